' Keeps a branch outbox: one tracking row per record, keyed by a family letter and a key id, with
' a change counter, a state code and a reason code. Builds SQL text for this: a trigger on the
' barcode table that saves an item's barcode list as it was before a change, and then bumps that
' item's change counter. The slab helpers split saved barcode lines and compare them field by
' field to make JSON change rows, which are added to a payload. The company's program version is
' stored in a meta row of the same table and read back, so the code can decide which body features
' the company can't accept yet.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaBranchOutbox

    Friend Const SlabsFieldKey = "#slabs"

    ''' <summary>
    ''' Separates the fields of a slab line. The SQL snapshot writes NCHAR(9), which is this same
    ''' character, so lines built in SQL split correctly in SlabHead and ParseSlabLine.
    ''' </summary>
    Private Const SlabTab = ControlChars.Tab

    Friend Const CaptureVersion = 9

    ''' <summary>
    ''' Family value of meta rows, which are not records. NoteCompanyVersion stores the company
    ''' version under it and skips it when it bumps change counters.
    ''' </summary>
    Private Const MetaFamily = "#"

    ''' <summary>
    ''' Values stored in the State column. SettledSql writes 1 to 5 as literal numbers, so any
    ''' renumbering must also change that SQL.
    ''' </summary>
    Public Const StateChanged = 0
    Public Const StateSealed = 1
    Public Const StateNothing = 2
    Public Const StateStays = 3
    Public Const StateVoided = 4
    Public Const StateReleased = 5

    ''' <summary>
    ''' Codes stored in the Reason column and turned into user messages by ReasonLine.
    ''' NoteCompanyVersion also matches ReasonCompanyOlder in SQL.
    ''' </summary>
    Public Const ReasonKind = "KIND_NOT_CARRIED"
    Public Const ReasonNewCard = "NEW_CARD"
    Public Const ReasonUnapproved = "UNAPPROVED_AT_BRANCH"
    Public Const ReasonChangedAfterSending = "CHANGED_AFTER_SENDING"
    Public Const ReasonCurrency = "CURRENCY_NOT_CARRIED"
    Public Const ReasonNewCategory = "NEW_CATEGORY"
    Public Const ReasonCompanyOlder = "COMPANY_OLDER"
    Public Const ReasonMarbleAccrual = "MARBLE_ACCRUAL"
    Public Const ReasonMemoDraft = "MEMO_DRAFT"

    Public Const ReleasedTable = "TblSilaBranchReleased"
    Private Const VoidReason = "حُذف المستند أو أُعيد إلى الانتظار قبل إرساله."

    Friend Const PartyCreateSince = "24.2.7.918"

    Friend Const MarbleFieldKey = "#marble"
    ' مفتاح قائمة تكسير المستند
    Friend Const MarbleCutFieldKey = "#marblecut"
    Friend Const MarbleCutUnitFieldKey = "#marblecutunit"
    Friend Const MarbleFreeBaseFieldKey = "#marblefreebase"
    ' مفتاح قائمة هدر الرخام
    Friend Const MarbleWasteFieldKey = "#marblewaste"
    Friend Const MarbleSketchFieldKey = "#marblesketch"

    ' وقت لقطة عدد الفرع داخل جسم المذكرة
    Friend Const CountBranchFieldKey = "#branchcount"

    Friend Const CountBookRefFieldKey = "#bookref"

    ''' <summary>
    ''' Same as PartyCreateSince; CompanyBelowMinimum compares the company version against it.
    ''' </summary>
    Friend Const MinimumCompanyVersion = PartyCreateSince

    ''' <summary>
    ''' KeyId of the meta row that holds the company version. NoteCompanyVersion writes it and
    ''' KnownCompanyVersion reads it, so both must use this same key.
    ''' </summary>
    Private Const CompanyVersionKey As Long = 1

    ''' <summary>
    ''' Letters stored in the Family column. The barcode trigger writes FamilyItem rows, and
    ''' SettledSql and FatoraLineSpec also use the literal families 'Q' and 'F'.
    ''' </summary>
    Public Const FamilyAccount = "A"
    Public Const FamilyItem = "I"
    Public Const FamilyCategory = "G"
    Public Const FamilyParty = "P"
    Public Const FamilyMemo = "J"

    Friend Const DraftMemoRejudgeKey As Long = 22
    Friend Const DraftMemoRejudgeVersion As Long = 1

    ''' <summary>
    ''' Filter on outbox alias o, so the calling query must name the table o. A row counts as
    ''' settled when BuiltChangeNo has caught up with ChangeNo and its state is 2, 4 or 5. It also
    ''' counts when sealed with SendState done or waiting, or when it stays with reason
    ''' NOT_AT_COMPANY and a positive Seq. Family 'Q' rows in state 0 or 2 also count when their
    ''' journal has no sheet of the listed document type, even if the change numbers differ.
    ''' </summary>
    Private Const SettledSql = "((o.BuiltChangeNo = o.ChangeNo AND (o.State IN (2, 4, 5) OR (o.State = 1 AND o.SendState IN ('done', 'waiting')) OR (o.State = 3 AND o.Reason = 'NOT_AT_COMPANY' AND ISNULL(o.Seq, 0) > 0)))" &
        " OR (o.Family = 'Q' AND o.State IN (0, 2) AND NOT EXISTS (SELECT 1 FROM dbo.TblQaidNo jq JOIN dbo.TblSheet js ON js.SheetID = jq.DocumentType WHERE jq.QaidID = o.KeyId AND js.DocumentType = 11)))"

    Private Const HeldDocumentName = "مستند"
    Private Const HeldJournalName = "قيد"
    Private Const HeldAccountCardName = "بطاقة حساب"
    Private Const HeldItemCardName = "بطاقة صنف"
    Private Const HeldCategoryName = "فئة أصناف"
    Private Const HeldPartyName = "حساب تحليلي"
    Private Const HeldMemoName = "مذكرة جرد"

    Public Const FamilyEdit = "U"
    Friend Const EditKeyBase As Long = 1000000000000000

    Private Const HeldEditName = "تعديل مستند"

    Public Const FamilyShiftOpen = "S"
    Public Const FamilyShiftJoin = "M"
    Public Const FamilyShiftClose = "C"
    Friend Const ShiftOpenKind = "shift.open"
    Friend Const ShiftLaneSince = "24.2.7.918"

    Private Const HeldShiftOpenName = "فتح وردية"
    Private Const HeldShiftJoinName = "الدخول في وردية"
    Private Const HeldShiftCloseName = "إقفال وردية"

    Public Const FamilyWorkOrder = "W"
    Public Const FamilyOrderState = "O"

    Public Const FamilyOrderPrice = "X"
    Private Const HeldOrderPriceName = "تسعير أمر البيع"

    Public Const FamilyPayroll = "R"
    Public Const FamilyAssetMovement = "V"
    Public Const OwnedKindsSince = "24.2.7.918"

    Private Const HeldPayrollName = "كشف مرتبات"
    Private Const HeldMovementName = "حركة أصل"

    Private Const ReconcileDays = 3

    ''' <summary>
    ''' Builds a SQL expression for one barcode row of alias t: "barcode|unitId", then a tab, three
    ''' measures as decimal(19,3), the trimmed Alhozma, the sub-pack code, and a newline. When
    ''' sub-pack is off it writes an empty last field, so there are always five fields after the
    ''' head; ParseSlabLine needs exactly five. Example: barcode 123, unit 4, Altol 2.5 gives
    ''' "123|4", tab, "2.500", and so on. t is pasted into the SQL as raw text.
    ''' </summary>
    Private Shared Function SlabSnapshotLineSql(t As String, subPack As Boolean) As String
        Return "CONVERT(nvarchar(max), " & t & ".ItemBarcode) + N'|' + CONVERT(nvarchar(20), ISNULL(" & t & ".BarcodeUnitID, 0))" &
            " + NCHAR(9) + CONVERT(nvarchar(40), CONVERT(decimal(19,3), ISNULL(" & t & ".Altol, 0)))" &
            " + NCHAR(9) + CONVERT(nvarchar(40), CONVERT(decimal(19,3), ISNULL(" & t & ".Alard, 0)))" &
            " + NCHAR(9) + CONVERT(nvarchar(40), CONVERT(decimal(19,3), ISNULL(" & t & ".Alertefa, 0)))" &
            " + NCHAR(9) + RTRIM(CONVERT(nvarchar(max), ISNULL(" & t & ".Alhozma, N'')))" &
            " + NCHAR(9) + " & If(subPack, "RTRIM(CONVERT(nvarchar(max), ISNULL(" & t & ".SubPackCode, N'')))", "N''") & " + NCHAR(10)"
    End Function

    ''' <summary>
    ''' Returns CREATE TRIGGER text for dbo.TblBarcode. In pick, {0} is a placeholder for the alias;
    ''' it is filled with i for inserted and d for deleted, so both sides of the EXCEPT compare the
    ''' same columns.
    ''' </summary>
    Friend Shared Function BarcodeTriggerSql(subPack As Boolean) As String
        Dim pick = "BarcodeID, {0}.ItemID, {0}.ItemBarcode, {0}.BarcodeUnitID, {0}.Alhozma, {0}.Altol, {0}.Alard, {0}.Alertefa" &
            If(subPack, ", {0}.SubPackCode", "")
        Dim sb As New Text.StringBuilder
        ' The name is built the same way as in TriggerNameFor, so the trigger can be found again
        ' by that helper.
        sb.Append("CREATE TRIGGER ").Append("dbo.").Append(TriggerPrefix).Append("TblBarcode ON dbo.TblBarcode AFTER INSERT, UPDATE, DELETE AS").Append(vbLf)
        sb.Append("BEGIN").Append(vbLf)
        sb.Append("  SET NOCOUNT ON;").Append(vbLf)
        ' The trigger does nothing until the server table exists, and then nothing while guard row
        ' 1 has no item watermark.
        sb.Append("  IF OBJECT_ID(N'dbo.").Append("TblSilaBranchServer").Append("', N'U') IS NULL RETURN;").Append(vbLf)
        sb.Append("  DECLARE @w bigint = (SELECT TOP(1) ItemWatermark FROM dbo.").Append("TblSilaBranchGuard").Append(" WHERE Id = 1);").Append(vbLf)
        sb.Append("  IF @w IS NULL RETURN;").Append(vbLf)
        ' An UPDATE that leaves every picked column as it was returns early. EXCEPT treats two
        ' NULLs as equal, so changing NULL to NULL doesn't count as a change.
        sb.Append("  IF EXISTS (SELECT 1 FROM inserted) AND EXISTS (SELECT 1 FROM deleted)").Append(vbLf)
        sb.Append("     AND NOT EXISTS (SELECT i.").Append(String.Format(Globalization.CultureInfo.InvariantCulture, pick, "i")).Append(" FROM inserted i").Append(vbLf)
        sb.Append("                     EXCEPT SELECT d.").Append(String.Format(Globalization.CultureInfo.InvariantCulture, pick, "d")).Append(" FROM deleted d) RETURN;").Append(vbLf)
        ' If any touched item has a Frozen outbox row, THROW aborts the statement, so the barcode
        ' change is rolled back. The single quotes in the message are doubled so it fits inside
        ' the N'' literal.
        sb.Append("  IF EXISTS (SELECT 1 FROM (SELECT ItemID FROM inserted UNION SELECT ItemID FROM deleted) x JOIN dbo.").Append(TableName).Append(" o ON o.Family = '").Append(FamilyItem).Append("' AND o.KeyId = x.ItemID AND o.Frozen = 1)").Append(vbLf)
        sb.Append("    THROW ").Append(50741.ToString(Inv)).Append(", N'").Append(AnsweredLine.Replace("'", "''")).Append("', 1;").Append(vbLf)
        ' Rebuilds each touched item's barcode list as it was before the statement: current rows
        ' the statement did not insert, plus the deleted rows. This runs only for items at or
        ' below the watermark, and only when no before-image exists yet, so the earliest saved
        ' image survives later edits.
        sb.Append("  INSERT dbo.").Append(CardBeforeTable).Append(" (Family, CardId, Name, ValueTxt)").Append(vbLf)
        sb.Append("  SELECT '").Append(FamilyItem).Append("', s.ItemID, N'barcodes', s.doc.value('.', 'nvarchar(max)')").Append(vbLf)
        sb.Append("  FROM (SELECT x.ItemID, (SELECT q.t").Append(vbLf)
        sb.Append("               FROM (SELECT ").Append(SlabSnapshotLineSql("u", subPack)).Append(" t").Append(vbLf)
        sb.Append("               FROM dbo.TblBarcode u WHERE u.ItemID = x.ItemID AND ISNULL(u.ItemBarcode, N'') <> N''").Append(vbLf)
        sb.Append("                 AND NOT EXISTS (SELECT 1 FROM inserted i2 WHERE i2.BarcodeID = u.BarcodeID)").Append(vbLf)
        sb.Append("               UNION ALL").Append(vbLf)
        sb.Append("               SELECT ").Append(SlabSnapshotLineSql("d2", subPack)).Append(" t").Append(vbLf)
        sb.Append("               FROM deleted d2 WHERE d2.ItemID = x.ItemID AND ISNULL(d2.ItemBarcode, N'') <> N'') q").Append(vbLf)
        ' Sorting by the line text makes the same set of rows give the same text every time. FOR
        ' XML PATH with TYPE and .value('.') joins the lines as plain text, not as escaped XML.
        sb.Append("               ORDER BY q.t FOR XML PATH(''), TYPE) doc").Append(vbLf)
        sb.Append("       FROM (SELECT DISTINCT ItemID FROM inserted UNION SELECT DISTINCT ItemID FROM deleted) x) s").Append(vbLf)
        sb.Append("  WHERE s.ItemID <= @w").Append(vbLf)
        sb.Append("    AND NOT EXISTS (SELECT 1 FROM dbo.").Append(CardBeforeTable).Append(" b WHERE b.Family = '").Append(FamilyItem).Append("' AND b.CardId = s.ItemID AND b.Name = N'barcodes');").Append(vbLf)
        ' Existing item rows get ChangeNo plus one. The INSERT after it adds rows only for items
        ' that have none, with column defaults, so new rows are not bumped twice.
        sb.Append("  UPDATE o SET ChangeNo = o.ChangeNo + 1, LastUtc = SYSUTCDATETIME() FROM dbo.").Append(TableName).Append(" o").Append(vbLf)
        sb.Append("  JOIN (SELECT DISTINCT ItemID FROM (SELECT ItemID FROM inserted UNION SELECT ItemID FROM deleted) x WHERE ItemID IS NOT NULL) c ON o.Family = '").Append(FamilyItem).Append("' AND o.KeyId = c.ItemID;").Append(vbLf)
        sb.Append("  INSERT dbo.").Append(TableName).Append(" (Family, KeyId) SELECT DISTINCT '").Append(FamilyItem).Append("', x.ItemID FROM (SELECT ItemID FROM inserted UNION SELECT ItemID FROM deleted) x").Append(vbLf)
        sb.Append("    WHERE x.ItemID IS NOT NULL AND NOT EXISTS (SELECT 1 FROM dbo.").Append(TableName).Append(" o WHERE o.Family = '").Append(FamilyItem).Append("' AND o.KeyId = x.ItemID);").Append(vbLf)
        sb.Append("END")
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' COL_LENGTH returns NULL when the table or the column is missing, which gives False. A null
    ''' column name is sent as an empty string and also gives False.
    ''' </summary>
    Private Shared Function ColumnExists(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction,
                                         table As String, column As String) As Boolean
        Using cmd As New SqlClient.SqlCommand("SELECT CASE WHEN COL_LENGTH(@t, @c) IS NULL THEN 0 ELSE 1 END", connection, transaction)
            cmd.Parameters.Add("@t", SqlDbType.NVarChar, 300).Value = "dbo." & table
            cmd.Parameters.Add("@c", SqlDbType.NVarChar, 128).Value = If(column, String.Empty)
            Return Convert.ToInt32(cmd.ExecuteScalar(), Inv) = 1
        End Using
    End Function

    ' رأس سطر الشريحة: كل ما قبل أول تاب
    Friend Shared Function SlabHead(line As String) As String
        ' Null counts as empty. A line with no tab is returned whole.
        Dim tab = (If(line, String.Empty)).IndexOf(SlabTab)
        Return If(tab < 0, If(line, String.Empty), line.Substring(0, tab))
    End Function

    ''' <summary>
    ''' The code is the head up to its last '|', so a barcode can itself contain '|'. Returns False
    ''' when there is no '|' or the code would be empty. values is set only when exactly five fields
    ''' follow the head; otherwise it stays Nothing but the result is still True. Example: "AB|3"
    ''' then five tab-separated fields gives code "AB" and those five strings.
    ''' </summary>
    Private Shared Function ParseSlabLine(line As String, ByRef code As String, ByRef values() As String) As Boolean
        code = Nothing
        values = Nothing
        Dim head = SlabHead(line)
        Dim k = head.LastIndexOf("|"c)
        If k <= 0 Then Return False
        code = head.Substring(0, k)
        ' A head shorter than the line means a tab was found after it.
        If head.Length < line.Length Then
            Dim fields = line.Substring(head.Length + 1).Split(SlabTab)
            If fields.Length = 5 Then values = fields
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns the payload unchanged when there are no slabs. DateParseHandling.None keeps
    ''' date-like strings as text, and MaxDepth rejects deeper nesting with a reader exception. An
    ''' existing "slabs" value is replaced, and the result is written in canonical form.
    ''' </summary>
    Private Shared Function WithItemSlabs(payload As String, slabs As JArray) As String
        If payload Is Nothing OrElse slabs Is Nothing OrElse slabs.Count = 0 Then Return payload
        Dim root As JObject
        Using reader As New JsonTextReader(New IO.StringReader(payload)) With {.DateParseHandling = DateParseHandling.None, .MaxDepth = 16}
            root = JObject.Load(reader)
        End Using
        root("slabs") = slabs
        Return VelratoOfflineCanonicalJson.Write(root)
    End Function

    ''' <summary>
    ''' Compares the fields at each index of SlabFieldKeys with an ordinal check, so "1.0" and
    ''' "1.000" differ. Both arrays must be at least that long. Returns Nothing when no field
    ''' differs, so callers can skip the row. Example: before(0) "1.000" and after(0) "1.500" give
    ''' one change with both values.
    ''' </summary>
    Private Shared Function SlabRow(code As String, before() As String, after() As String) As JObject
        Dim changes As New JArray
        For i = 0 To SlabFieldKeys.Length - 1
            If Not String.Equals(before(i), after(i), StringComparison.Ordinal) Then
                changes.Add(New JObject From {
                    {"field", SlabFieldKeys(i)}, {"old", before(i)}, {"new", after(i)}})
            End If
        Next
        If changes.Count = 0 Then Return Nothing
        Return New JObject From {{"barcode", code}, {"changes", changes}}
    End Function

    ''' <summary>
    ''' Private, so the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function IsRefused(reason As String) As Boolean
        Return (If(reason, String.Empty)).StartsWith(RefusedReasonPrefix, StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Refused reasons are checked first, with the prefix removed. The two dependency codes get a
    ''' fixed message. Any other code uses ErrorLabel, or a general message when the label is blank
    ''' or just repeats the code. Other reasons map through the Select, and unknown reasons get a
    ''' default message.
    ''' </summary>
    Public Shared Function ReasonLine(reason As String) As String
        If IsRefused(reason) Then
            Dim code = reason.Substring(RefusedReasonPrefix.Length)
            If code = "WEB_OFFLINE_DEPENDENCY_FAILED" OrElse code = "WEB_COUNT_CONTEXT" Then
                Return "لم تقبله الشركة بعد لأن بطاقة أو مستندًا قبله لم يُقبل؛ يُرسل معه من جديد."
            End If
            Dim label = SilaWebSyncCenterService.ErrorLabel(code)
            If String.IsNullOrWhiteSpace(label) OrElse String.Equals(label, code, StringComparison.Ordinal) Then
                Return "لم تقبله الشركة بعد؛ يُرسل من جديد."
            End If
            Return "لم تقبله الشركة: " & label
        End If
        Select Case If(reason, String.Empty)
            Case ReasonKind
                Return "نوع من المستندات يُرسل إلى الشركة مع الاتصال بها."
            Case ReasonNewCard
                Return "مستند على بطاقة جديدة أُضيفت في الفرع."
            Case ReasonUnapproved
                Return "مستند علّقته في الفرع؛ يُرسل بعد اعتماده من جديد."
            Case ReasonChangedAfterSending
                Return "مستند عُدّل بعد إرساله إلى الشركة."
            Case ReasonCardChange
                Return "بطاقة أُضيفت أو عُدّلت في الفرع."
            Case ReasonCurrency
                Return "مستند عملة يُرسل إلى الشركة مع الاتصال بها."
            Case ReasonNewCategory
                Return "صنف على تصنيف جديد أُنشئ في الفرع."
            Case ReasonCompanyOlder
                Return "يُرسل بعد تحديث برنامج الشركة."
            Case ReasonMarbleAccrual
                Return "قيد أجور فنيي فاتورة رخام؛ يُرسل مع فاتورته لاحقًا."
            Case ReasonMemoDraft
                Return "مذكرة جرد لم تُعتمد بعد؛ اعتمدها لتُرسل إلى الشركة."
            Case ReasonNotAtCompany
                Return "لم يصل إلى الشركة."
            Case Else
                Return "ينتظر المراجعة."
        End Select
    End Function

    ''' <summary>
    ''' Asks the reader about waste items only when the company version is too old for the kind's
    ''' waste key. A null reader gives False.
    ''' </summary>
    Friend Shared Function CompanyRefusesWaste(kindName As String, reader As VelratoBranchOutboxReader, d As VelratoBranchOutboxDocument, companyVersion As String) As Boolean
        If reader Is Nothing OrElse Not CompanyRefusesKind(kindName & MarbleWasteFieldKey, companyVersion) Then Return False
        Return reader.HasMarbleWasteItems(d)
    End Function

    ''' <summary>
    ''' Searches the serialized JSON text for marker strings instead of parsing it. Patterns such as
    ''' "marble":{ only match compact output with no spaces. The book-reference check needs both
    ''' markers and must come before the last check, because that last branch returns its result
    ''' even when it is False.
    ''' </summary>
    Friend Shared Function CompanyRefusesBody(kindName As String, content As String, companyVersion As String) As Boolean
        If content Is Nothing Then Return False
        If content.IndexOf("""barcode_ref"":", StringComparison.Ordinal) >= 0 AndAlso CompanyRefusesKind(SlabLineKey, companyVersion) Then Return True
        If content.IndexOf("""document_classification"":", StringComparison.Ordinal) >= 0 AndAlso CompanyRefusesKind(ClassificationFieldKey, companyVersion) Then Return True
        If content.IndexOf("""marble"":{", StringComparison.Ordinal) >= 0 AndAlso CompanyRefusesKind(kindName & MarbleFieldKey, companyVersion) Then Return True
        If content.IndexOf("""cuts"":[", StringComparison.Ordinal) >= 0 AndAlso CompanyRefusesKind(kindName & MarbleCutFieldKey, companyVersion) Then Return True
        If content.IndexOf("""cut_unit"":", StringComparison.Ordinal) >= 0 AndAlso CompanyRefusesKind(kindName & MarbleCutUnitFieldKey, companyVersion) Then Return True
        If content.IndexOf("""free_base"":true", StringComparison.Ordinal) >= 0 AndAlso CompanyRefusesKind(kindName & MarbleFreeBaseFieldKey, companyVersion) Then Return True
        If content.IndexOf("""sketch"":""", StringComparison.Ordinal) >= 0 AndAlso CompanyRefusesKind(kindName & MarbleSketchFieldKey, companyVersion) Then Return True
        If content.IndexOf("{""item_ref"":", StringComparison.Ordinal) >= 0 AndAlso content.IndexOf("""branch_book_at_approval"":", StringComparison.Ordinal) >= 0 AndAlso CompanyRefusesKind(kindName & CountBookRefFieldKey, companyVersion) Then Return True
        If content.IndexOf("""count_moment"":", StringComparison.Ordinal) >= 0 OrElse content.IndexOf("""branch_book_at_approval"":", StringComparison.Ordinal) >= 0 Then
            Return CompanyRefusesKind(kindName & CountBranchFieldKey, companyVersion)
        End If
        Return False
    End Function

    Friend Shared Function CompanyBelowMinimum(companyVersion As String) As Boolean
        ' A blank version counts as unknown, not as too old.
        If String.IsNullOrWhiteSpace(companyVersion) Then Return False
        Return VelratoBranchServerStore.CompareVersions(companyVersion.Trim(), MinimumCompanyVersion) < 0
    End Function

    Friend Shared Function CompanyRefusesKind(kindName As String, companyVersion As String) As Boolean
        Dim since As String = Nothing
        ' A kind missing from KindSince, or a blank version, gives False. The kind is refused only
        ' when CompareVersions ranks the company version below the kind's since version.
        If String.IsNullOrEmpty(kindName) OrElse String.IsNullOrWhiteSpace(companyVersion) OrElse Not KindSince.TryGetValue(kindName, since) Then Return False
        Return VelratoBranchServerStore.CompareVersions(companyVersion, since) < 0
    End Function

    Friend Shared Sub NoteCompanyVersion(branchConnectionString As String, companyVersion As String)
        ' The version is trimmed and cut to 40 characters to fit the varchar(40) column, and an
        ' empty result writes nothing.
        Dim version = VelratoBranchServerStore.Cut((If(companyVersion, String.Empty)).Trim(), 40)
        If version.Length = 0 Then Return
        Try
            Using connection As New SqlClient.SqlConnection(branchConnectionString)
                connection.Open()
                ' Runs only when the stored value differs. It updates the meta row, or inserts it
                ' with state Nothing when it is missing. It then bumps ChangeNo on every staying
                ' COMPANY_OLDER row so those rows are judged again against the new version.
                ' Storing the same version again bumps nothing.
                Using cmd As New SqlClient.SqlCommand(
                    "IF OBJECT_ID(N'dbo." & TableName & "', N'U') IS NOT NULL AND NOT EXISTS (SELECT 1 FROM dbo." & TableName & " WHERE Family = '" & MetaFamily & "' AND KeyId = @k AND Reason = @v)" &
                    " BEGIN UPDATE dbo." & TableName & " SET Reason = @v, LastUtc = SYSUTCDATETIME() WHERE Family = '" & MetaFamily & "' AND KeyId = @k;" &
                    " IF @@ROWCOUNT = 0 INSERT dbo." & TableName & " (Family, KeyId, ChangeNo, BuiltChangeNo, State, Reason) VALUES ('" & MetaFamily & "', @k, 1, 1, " & StateNothing.ToString(Inv) & ", @v);" &
                    " UPDATE dbo." & TableName & " SET ChangeNo = ChangeNo + 1, LastUtc = SYSUTCDATETIME() WHERE Family <> '" & MetaFamily & "' AND State = " & StateStays.ToString(Inv) & " AND Reason = @r; END",
                    connection) With {.CommandTimeout = 30}
                    cmd.Parameters.Add("@k", SqlDbType.BigInt).Value = CompanyVersionKey
                    cmd.Parameters.Add("@v", SqlDbType.VarChar, 40).Value = version
                    cmd.Parameters.Add("@r", SqlDbType.VarChar, 40).Value = ReasonCompanyOlder
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' Errors are swallowed and only the exception type name is traced; out-of-memory
            ' errors still propagate.
            Trace.WriteLine("Branch outbox company version: " & ex.GetType().Name)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the caller's open connection with no transaction. Returns an empty string when the
    ''' table or the meta row is missing.
    ''' </summary>
    Friend Shared Function KnownCompanyVersion(connection As SqlClient.SqlConnection) As String
        Using cmd As New SqlClient.SqlCommand(
            "IF OBJECT_ID(N'dbo." & TableName & "', N'U') IS NULL SELECT CAST('' AS varchar(40)) ELSE SELECT ISNULL((SELECT TOP(1) Reason FROM dbo." & TableName & " WHERE Family = '" & MetaFamily & "' AND KeyId = " & CompanyVersionKey.ToString(Inv) & "), '')",
            connection) With {.CommandTimeout = 15}
            Return Convert.ToString(cmd.ExecuteScalar(), Inv).Trim()
        End Using
    End Function

    Private Shared Function HeaderKeys(key As String) As String
        Return "SELECT " & key & " FROM inserted WHERE " & key & " > @w UNION SELECT " & key & " FROM deleted WHERE " & key & " > @w"
    End Function

    ''' <summary>
    ''' Line-table changes are credited to the header's IDNumber under family F. The line rows are
    ''' joined to TblFatora on FatoraID and DocumentType, and only headers above the watermark are
    ''' kept.
    ''' </summary>
    Private Shared Function FatoraLineSpec(table As String) As CaptureSpec
        Return New CaptureSpec With {
            .Table = table,
            .Family = "F",
            .Watermark = "FatoraWatermark",
            .Required = False,
            .KeysSql = "SELECT DISTINCT f.IDNumber FROM (SELECT FatoraID, DocumentType FROM inserted UNION SELECT FatoraID, DocumentType FROM deleted) x JOIN dbo.TblFatora f ON f.FatoraID = x.FatoraID AND f.DocumentType = x.DocumentType WHERE f.IDNumber > @w"}
    End Function

    ''' <summary>
    ''' Type codes for alias d: n is a number with three decimals (2.5 becomes "2.500"), f is a flag
    ''' where any non-zero gives '1', d is a date in yyyy-mm-dd form (style 23), and i is an integer
    ''' with null as 0. Any other code gives trimmed text, and NULL stays NULL.
    ''' </summary>
    Private Shared Function SnapshotSql(column As String, type As Char) As String
        Select Case type
            Case "n"c
                Return "CONVERT(nvarchar(40), CONVERT(decimal(19,3), ISNULL(d.[" & column & "], 0)))"
            Case "f"c
                Return "CASE WHEN ISNULL(d.[" & column & "], 0) <> 0 THEN N'1' ELSE N'0' END"
            Case "d"c
                Return "CONVERT(nvarchar(10), TRY_CONVERT(date, d.[" & column & "]), 23)"
            Case "i"c
                Return "CONVERT(nvarchar(40), ISNULL(d.[" & column & "], 0))"
            Case Else
                Return "RTRIM(CONVERT(nvarchar(max), d.[" & column & "]))"
        End Select
    End Function

    ''' <summary>
    ''' Must match the name BarcodeTriggerSql gives its trigger.
    ''' </summary>
    Friend Shared Function TriggerNameFor(table As String) As String
        Return TriggerPrefix & table
    End Function
End Class
