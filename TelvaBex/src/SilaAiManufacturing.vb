' Creates a manufacturing document on behalf of a web user and checks whether an item has a
' manufacturing recipe. It does most of the work by reflecting into non-public Shared members of
' VelratoManufacturingDemandService and into SilaWebRequests.RunAsWebUser. Create wraps the work
' in a RunAsWebUser call, and the delegate it passes runs CreateWithin. CreateWithin replays an
' already completed effect, or else allocates an invoice id and number, inserts the TblFatora
' header, creates the draft batch lines and marks the web request as awaiting approval, all in one
' serializable transaction. Failures come back to the caller as an Outcome message rather than as
' exceptions.
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Friend NotInheritable Class SilaAiManufacturing
    ''' <summary>
    ''' Shared with Call0 and RunAsMethod, so only Shared non-public members are found; public or
    ''' instance members resolve to Nothing.
    ''' </summary>
    Private Shared ReadOnly Flags As System.Reflection.BindingFlags =
        Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic
    Private Shared ReadOnly Demand As Type = GetType(VelratoManufacturingDemandService)
    ''' <summary>
    ''' Stays Nothing when SilaWebRequests has no matching RunAsWebUser, and Create then returns a
    ''' message without touching the database.
    ''' </summary>
    Private Shared ReadOnly RunAsMethod As Reflection.MethodInfo =
        GetType(SilaWebRequests).GetMethod("RunAsWebUser", Flags)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Invokes a non-public Shared member of VelratoManufacturingDemandService by name. A missing
    ''' member throws with the name in the message. Exceptions from the target arrive wrapped in
    ''' TargetInvocationException.
    ''' </summary>
    Private Shared Function Call0(name As String, ParamArray args As Object()) As Object
        ' An overload or name mismatch shows up here as Nothing and becomes the SILAAI_MFG_
        ' exception below.
        Dim m As Reflection.MethodInfo = Demand.GetMethod(name, Flags)
        If m Is Nothing Then Throw New InvalidOperationException("SILAAI_MFG_" & name)
        Return m.Invoke(Nothing, args)
    End Function

    ''' <summary>
    ''' Opens its own connection with no transaction and is true when any TblTarkeba row has
    ''' MontajID equal to itemId.
    ''' </summary>
    Public Shared Function HasRecipe(connectionString As String, itemId As Long) As Boolean
        Using c As New Data.SqlClient.SqlConnection(connectionString)
            c.Open()
            Return Convert.ToInt32(VelratoStoreRepository.Scalar(
                c, Nothing, "SELECT COUNT(*) FROM dbo.TblTarkeba WHERE MontajID=@i", "@i", itemId),
                Globalization.CultureInfo.InvariantCulture) > 0
        End Using
    End Function

    ''' <summary>ينشئ مذكرة تصنيع عبر خط التنفيذ الجامع بصفة المستخدم الويب.</summary>
    Public Shared Function Create(connectionString As String,
                                  userNo As Long,
                                  sheetId As Long,
                                  products As IList(Of Product),
                                  note As String,
                                  webSession As Guid,
                                  effectId As Guid) As Outcome
        ' Is shared with the delegate below, so values that CreateWithin sets are visible here
        ' after RunAsWebUser returns.
        Dim result As New Outcome
        If RunAsMethod Is Nothing Then
            result.Message = "إنشاء مذكرة التصنيع من المساعد غير متاح في هذه النسخة؛ أنشئها من «فاتورة تصنيع»."
            Return result
        End If

        Try
            Using c As New Data.SqlClient.SqlConnection(connectionString)
                c.Open()
                ' This ReadCommitted transaction is only used to load the user and to pass to
                ' RunAsWebUser; CreateWithin opens and commits its own connection and transaction.
                Using txc As Data.SqlClient.SqlTransaction = c.BeginTransaction(Data.IsolationLevel.ReadCommitted)
                    Dim user As SilaWebRequests.WebUser = SilaWebRequests.LoadUser(c, txc, userNo, connectionString)
                    Dim execute As Action = Sub()
                                                CreateWithin(connectionString, userNo, sheetId, products, note, result, webSession, effectId)
                                            End Sub
                    ' Positional arguments must match RunAsWebUser's parameter order; the last one
                    ' is the rejection code passed to that method.
                    RunAsMethod.Invoke(Nothing, New Object() {c, txc, user, connectionString, execute, "WEB_MANUFACTURING_REJECTED"})
                    txc.Commit()
                End Using
            End Using
        Catch ex As Exception
            ' Reflection wraps whatever RunAsWebUser throws in TargetInvocationException, so the
            ' real exception is unwrapped first.
            Dim inner As Exception = If(TypeOf ex Is Reflection.TargetInvocationException AndAlso ex.InnerException IsNot Nothing,
                                         ex.InnerException, ex)
            Dim rejection As SilaWebRejection = TryCast(inner, SilaWebRejection)
            ' A rejection that carries an inner exception is reported by that cause; one without
            ' an inner exception is reported by its code and field.
            Dim root As Exception = If(rejection IsNot Nothing AndAlso rejection.InnerException IsNot Nothing,
                                       rejection.InnerException, inner)
            ' Unwraps a second TargetInvocationException, which can come from Call0 inside the
            ' rejection.
            If TypeOf root Is Reflection.TargetInvocationException AndAlso root.InnerException IsNot Nothing Then
                root = root.InnerException
            End If
            result.Saved = False
            ' Example: a bare SilaWebRejection becomes the ErrorText for its Code and Field, and
            ' anything else becomes the prefix plus at most 300 characters of the root message.
            result.Message = If(rejection IsNot Nothing AndAlso rejection.InnerException Is Nothing,
                                SilaWebSyncCenterService.ErrorText(rejection.Code, rejection.Field, ""),
                                "لم تُنشأ مذكرة التصنيع: " & SilaAgentText.Truncate(root.Message, 300))
            Return result
        End Try

        ' History is written only for a new save; a replayed effect was already recorded. This
        ' runs outside the Try, so an exception here reaches the caller.
        If result.Saved AndAlso Not result.Replayed Then
            SilaAiWebDocumentRunner.WriteAssistantHistory(connectionString, userNo, sheetId, result.FatoraId,
                                                          "حفظ معلّق من سيلا AI",
                                                          "إنشاء مذكرة تصنيع رقم [" & result.DocumentNo & "] من قوالب المنتجات")
        End If
        Return result
    End Function

    Private Shared Sub CreateWithin(connectionString As String,
                                    userNo As Long,
                                    sheetId As Long,
                                    products As IList(Of Product),
                                    note As String,
                                    result As Outcome,
                                    webSession As Guid,
                                    effectId As Guid)
        ' Checked before any connection opens, so a caller without permission changes nothing.
        If Not VelratoManufacturingDemandService.CanCreate() Then
            Throw New UnauthorizedAccessException("ليست لديك صلاحية إنشاء مذكرة تصنيع.")
        End If
        Using c As New Data.SqlClient.SqlConnection(connectionString)
            c.Open()
            ' Serializable together with the posting lock keeps concurrent postings from
            ' allocating the same number or duplicating an effect.
            Using tx As Data.SqlClient.SqlTransaction = c.BeginTransaction(Data.IsolationLevel.Serializable)
                SilaInventoryAtomicOperations.AcquireInvoicePostingLock(c, tx)
                ' The payload is sheet, products and note serialized as compact JSON, and
                ' BeginEffect receives it with the effectId.
                Dim effectPayload As String = JObject.FromObject(
                    New With {.sheet_id = sheetId, .products = products, .note = note}).ToString(Formatting.None)
                Dim completedEffect As Data.DataRow = SilaAiWebDocumentRunner.BeginEffect(
                    c, tx, effectId, userNo, webSession, "assistant.manufacturing", effectPayload)
                ' Idempotent replay: a repeated effectId returns the stored DocumentID and
                ' DocumentNo and commits without creating a second document.
                If SilaAiWebDocumentRunner.IsCompletedEffect(completedEffect) Then
                    result.FatoraId = Convert.ToInt64(completedEffect("DocumentID"), Globalization.CultureInfo.InvariantCulture)
                    result.DocumentNo = Convert.ToString(completedEffect("DocumentNo"), Globalization.CultureInfo.InvariantCulture)
                    result.Saved = True
                    result.Replayed = True
                    tx.Commit()
                    Return
                End If
                Dim book As Data.DataRow = CType(Call0("ReadBook", c, tx, sheetId), Data.DataRow)
                ' A DBNull store becomes 0 and is handed to ValidateStore, which decides whether 0
                ' is acceptable.
                Dim storeId As Long = If(IsDBNull(book("FatoraStoreID")), 0L, Convert.ToInt64(book("FatoraStoreID"), Globalization.CultureInfo.InvariantCulture))
                Call0("ValidateStore", c, tx, storeId)
                ' The production store column is optional; when it is missing, null or not
                ' positive, output goes to the book's main store.
                Dim entajStoreId As Long = If(book.Table.Columns.Contains("FatoraEntajStoreID") AndAlso Not IsDBNull(book("FatoraEntajStoreID")),
                    Convert.ToInt64(book("FatoraEntajStoreID"), Globalization.CultureInfo.InvariantCulture), 0L)
                If entajStoreId <= 0 Then entajStoreId = storeId
                ' One cost center, read once, is applied to every output line and to the header.
                Dim costCenterId As Long = CLng(Call0("SecurityNumber", "TreeCostID"))
                Dim prepared As New List(Of SilaManufacturingBatchOutput)
                For i As Integer = 0 To products.Count - 1
                    Dim item As Product = products(i)
                    ' Uses the demand service's recipe check inside this transaction, not the
                    ' public HasRecipe, which opens a separate connection.
                    If Not CBool(Call0("HasRecipe", c, tx, item.ItemId)) Then
                        Throw New InvalidOperationException("لا يوجد قالب تصنيع للصنف رقم " & item.ItemId.ToString(Globalization.CultureInfo.InvariantCulture) & "؛ أنشئه في «قوالب التصنيع» أولًا.")
                    End If
                    ' Only units with a positive factor qualify, ordered by smallest factor, then
                    ' default unit, then UnitID. Example: units with factors 12 and 1 and UnitId 0
                    ' select the factor-1 unit. When UnitId is positive, only that unit can match.
                    Dim unit As Data.DataTable = VelratoStoreRepository.Table(
                        c, tx,
                        "SELECT TOP(1) UnitID,UnitKmia,(SELECT ItemName FROM dbo.TblItem WHERE ItemID=@i) ItemName " &
                        "FROM dbo.TblUnity WHERE ItemID=@i AND UnitKmia>0" &
                        If(item.UnitId > 0, " AND UnitID=@u", "") &
                        " ORDER BY UnitKmia,UnitDefult DESC,UnitID", "@i", item.ItemId, "@u", item.UnitId)
                    ' Zero rows means the item has no positive-factor unit, or the requested unit
                    ' does not exist or has a non-positive factor.
                    If unit.Rows.Count <> 1 Then
                        Throw New InvalidOperationException("وحدة الصنف رقم " & item.ItemId.ToString(Globalization.CultureInfo.InvariantCulture) & " غير صالحة.")
                    End If
                    ' A per-line store overrides the production store only when it is positive,
                    ' and it is validated on its own.
                    Dim productStoreId As Long = If(item.StoreId > 0, item.StoreId, entajStoreId)
                    Call0("ValidateStore", c, tx, productStoreId)
                    prepared.Add(New SilaManufacturingBatchOutput() With {
                        .ItemID = item.ItemId,
                        .ItemName = Convert.ToString(unit.Rows(0)("ItemName"), Globalization.CultureInfo.InvariantCulture),
                        .Quantity = item.Quantity,
                        .UnitID = Convert.ToInt64(unit.Rows(0)("UnitID"), Globalization.CultureInfo.InvariantCulture),
                        .UnitFactor = Convert.ToDecimal(unit.Rows(0)("UnitKmia"), Globalization.CultureInfo.InvariantCulture),
                        .StoreID = productStoreId,
                        .CostCenterID = costCenterId,
                        .SortOrder = i})
                Next
                Dim bookTable As String = Convert.ToString(book("TblNoName"), Globalization.CultureInfo.InvariantCulture)
                ' The table name is concatenated into SQL below, so it must be a plain identifier;
                ' brackets or spaces are rejected.
                If Not Regex.IsMatch(bookTable, "\A[A-Za-z_][A-Za-z0-9_]*\z") Then
                    Throw New InvalidOperationException("جدول أرقام دفتر التصنيع غير صالح.")
                End If
                ' Exactly one identity column named FatoraID must exist on dbo's table, because
                ' its SCOPE_IDENTITY becomes the invoice id.
                If Convert.ToInt32(VelratoStoreRepository.Scalar(
                       c, tx,
                       "SELECT COUNT(*) FROM sys.identity_columns c " &
                       "JOIN sys.tables t ON t.object_id=c.object_id " &
                       "JOIN sys.schemas sc ON sc.schema_id=t.schema_id " &
                       "WHERE sc.name=N'dbo' AND t.name=@n AND c.name=N'FatoraID'",
                       "@n", bookTable), Globalization.CultureInfo.InvariantCulture) <> 1 Then
                    Throw New InvalidOperationException("جدول أرقام دفتر التصنيع لا يحتوي هوية الفاتورة الصحيحة.")
                End If
                ' Inserting a row into the book's number table allocates the invoice id, which
                ' becomes TblFatora's FatoraID.
                Dim invoiceId As Long = Convert.ToInt64(VelratoStoreRepository.Scalar(
                    c, tx, "INSERT dbo.[" & bookTable & "](SaveUser) VALUES(@u); SELECT CONVERT(bigint,SCOPE_IDENTITY());", "@u", userNo), Globalization.CultureInfo.InvariantCulture)
                ' UPDLOCK and HOLDLOCK keep the latest number for this sheet locked until commit,
                ' so the serial derived from it cannot be taken twice.
                Dim previousNo As String = Convert.ToString(
                    VelratoStoreRepository.Scalar(c, tx,
                        "SELECT TOP(1) DocumentNo FROM dbo.TblFatora WITH(UPDLOCK,HOLDLOCK) " &
                        "WHERE DocumentType=@s ORDER BY FatoraID DESC", "@s", sheetId),
                    Globalization.CultureInfo.InvariantCulture)
                Dim sheetNo As String = VelratoDocumentNumbering.NextOrClassic(
                    c, tx, sheetId, TelvaBexModule.GetNextSerial(previousNo), Nothing)
                ' When numbering yields blank text, the document number falls back to the invoice
                ' id as text.
                If String.IsNullOrWhiteSpace(sheetNo) Then sheetNo = invoiceId.ToString(Globalization.CultureInfo.InvariantCulture)
                ' Uses the first general settings row by IDNumber, and a null CurrID or a missing
                ' row becomes currency 1 below.
                Dim currency = VelratoStoreRepository.Scalar(
                    c, tx, "SELECT TOP(1) ISNULL(CurrID,1) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber")
                Dim opened As DateTime = DateTime.Now
                ' Keys are case-insensitive for InsertValues. DocumentWait 1 creates the header as
                ' pending, and all amounts start at zero for the draft.
                Dim invoice As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                    {"FatoraID", invoiceId}, {"DocumentType", sheetId}, {"DocumentNo", sheetNo},
                    {"DocumentDate", opened.Date}, {"SaveUser", userNo}, {"SaveDate", opened.Date},
                    {"SaveTime", opened.TimeOfDay}, {"DocumentWait", 1}, {"Del", 0},
                    {"FatoraType", 0}, {"FatoraBusy", 0}, {"QaidID", 0},
                    {"ExpenseAllocationMode", 0}, {"TreeID", 0}, {"TreeCostID", costCenterId},
                    {"CurrID", If(currency Is Nothing OrElse IsDBNull(currency), 1L, Convert.ToInt64(currency, Globalization.CultureInfo.InvariantCulture))},
                    {"CurrSarf", 1D}, {"StoreID", storeId},
                    {"FatoraNote", SilaAgentText.Truncate(If(String.IsNullOrWhiteSpace(note), "مذكرة تصنيع من سيلا AI", note), 500)},
                    {"FatoraTotal", 0D}, {"FatoraAlkhasm", 0D}, {"FatoraAlsafy", 0D},
                    {"FatoraAlmadfo", 0D}, {"FatoraAlbaqy", 0D}, {"CurrFatoraTotal", 0D},
                    {"CurrFatoraAlkhasm", 0D}, {"CurrFatoraAlsafy", 0D}, {"CurrFatoraAlmadfo", 0D},
                    {"CurrFatoraAlbaqy", 0D}, {"FatoraAlmadfoCard", 0D}, {"CurrFatoraAlmadfoCard", 0D},
                    {"TreeID_Khazena", 0}, {"TreeID_Card", 0}, {"TalabyaID", 0},
                    {"FromStoreID", 0}, {"ToStoreID", 0}, {"FromTreeCostID", 0},
                    {"ToTreeCostID", 0}, {"GarmetraAmalID", 0}, {"TreeID_Mandob", 0},
                    {"ShippingComID", 0}, {"FatoraTotalCost", 0D}
                }
                Call0("InsertValues", c, tx, "TblFatora", invoice)
                ' The lines are created with by-value expense allocation and the header's store.
                SilaManufacturingBatchService.CreateDraft(c, tx, invoiceId, sheetId, prepared,
                                                          SilaInvoiceExpenseAllocationMode.ByValue,
                                                          Nothing, storeId, True, Nothing)
                ' RequestID is matched to effectId, which ties the web request row to this effect;
                ' Attempts counts each successful creation.
                VelratoStoreRepository.Exec(c, tx,
                    "UPDATE sila_web.Request SET State='awaiting_approval',SheetID=@sheet," &
                    "DocumentID=@document,DocumentNo=@number,Attempts=Attempts+1,ProcessedUtc=SYSUTCDATETIME() " &
                    "WHERE RequestID=@id",
                    "@sheet", sheetId, "@document", invoiceId, "@number", sheetNo, "@id", effectId)
                tx.Commit()
                ' The result is filled only after commit, so an exception before this leaves Saved
                ' False.
                result.Saved = True
                result.FatoraId = invoiceId
                result.DocumentNo = sheetNo
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' One requested output line; UnitId and StoreId of 0 or less mean that the defaults are
    ''' chosen.
    ''' </summary>
    Friend NotInheritable Class Product
        Public Property ItemId As Long
        Public Property UnitId As Long
        Public Property Quantity As Decimal
        Public Property StoreId As Long
    End Class

    ''' <summary>
    ''' Result returned to callers. Replayed is True only when an already completed effect was
    ''' returned, and Message is set only on failure or when the method is unavailable.
    ''' </summary>
    Friend NotInheritable Class Outcome
        Public Property Saved As Boolean
        Public Property Replayed As Boolean
        Public Property Message As String = ""
        Public Property FatoraId As Long
        Public Property DocumentNo As String = ""
    End Class
End Class
