' Turns a medical prescription into a pending pharmacy sales invoice in TblFatora and keeps the
' two linked. EnsurePendingInvoice reads the prescription head and finds any linked invoice, first
' through PharmacyFatoraID and then through SourcePrescriptionID. ReadInvoiceState classifies that
' invoice, and the result decides whether to stop, replace the pending lines in place, or save a
' new invoice from the draft that BuildDraft assembles. The invoice key is then written back to
' the prescription. Outcomes and warnings go back to the caller in a MedicalPharmacyOrderResult;
' errors land in its Message instead of being thrown.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization

Public NotInheritable Class MedicalPharmacyOrderService
    ''' <summary>
    ''' Every member is Shared, so the private constructor stops instances from being created.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Maps a connection string, compared case-insensitively, to whether TblFatora has a
    ''' SourcePrescriptionID column; the shown code never removes entries, so each answer holds for
    ''' the life of the process.
    ''' </summary>
    Private Shared ReadOnly sourceColumnCache As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' The alias is joined straight onto the column name, so callers pass it with its dot: "f."
    ''' yields " OR f.SourcePrescriptionID IS NOT NULL". An empty connection string, a missing
    ''' column or any error yields "", which leaves the caller's filter unchanged.
    ''' </summary>
    Public Shared Function PrescriptionInvoicesVisibleClause(Optional tableAlias As String = "") As String
        Try
            Dim cs = MedicalClinicalSql.ConnectionString()
            If String.IsNullOrWhiteSpace(cs) Then Return ""
            Dim hasSource As Boolean
            ' The lock covers both the lookup and the database probe, so concurrent first calls
            ' for one connection string do not each open a connection and race to write the entry.
            SyncLock sourceColumnCache
                If Not sourceColumnCache.TryGetValue(cs, hasSource) Then
                    Using cn As New SqlConnection(cs)
                        cn.Open()
                        hasSource = AdmissionRoomChargeService.HasColumn(cn, "TblFatora", "SourcePrescriptionID")
                    End Using
                    sourceColumnCache(cs) = hasSource
                End If
            End SyncLock
            Return If(hasSource, " OR " & tableAlias & "SourcePrescriptionID IS NOT NULL", "")
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty result, with no IDs and no message, when no pharmacy sheet is configured or
    ''' the prescription ID is not positive; callers must treat that as "nothing done" rather than
    ''' as an error.
    ''' </summary>
    Public Shared Function EnsurePendingInvoice(prescriptionId As Long, userNo As Long) As MedicalPharmacyOrderResult
        Dim out As New MedicalPharmacyOrderResult
        Dim pharmacySheetId = HospitalInpatientSettings.PharmacySheetID()
        If pharmacySheetId <= 0 OrElse prescriptionId <= 0 Then Return out

        Dim cs = MedicalClinicalSql.ConnectionString()
        Try
            Dim sickNo As Long = 0
            Dim enterNo As Long = 0
            Dim existingFatoraId As Long = 0
            Dim existingDocType As Long = 0

            Using cn As New SqlConnection(cs)
                cn.Open()
                ' Only prescriptions with Del=0 are read; a missing head returns at once with a
                ' message and before any invoice lookup.
                Using cmd As New SqlCommand("SELECT SickNo,ISNULL(EnterNo,0),ISNULL(PharmacyFatoraID,0),ISNULL(PharmacyDocumentType,0) FROM dbo.TblMedicalPrescription WHERE PrescriptionID=@p AND Del=0", cn)
                    cmd.Parameters.Add("@p", SqlDbType.BigInt).Value = prescriptionId
                    Using reader = cmd.ExecuteReader()
                        If Not reader.Read() Then
                            out.Message = "رأس الوصفة غير موجود."
                            Return out
                        End If
                        sickNo = AdmissionRoomChargeService.ToLong(reader(0))
                        enterNo = AdmissionRoomChargeService.ToLong(reader(1))
                        existingFatoraId = AdmissionRoomChargeService.ToLong(reader(2))
                        existingDocType = AdmissionRoomChargeService.ToLong(reader(3))
                    End Using
                End Using
                ' The SourcePrescriptionID lookup runs only when the prescription holds no stored
                ' link, and takes the newest non-deleted invoice (highest FatoraID).
                If existingFatoraId <= 0 Then
                    Using cmdInvoice As New SqlCommand("SELECT TOP(1) FatoraID,DocumentType FROM dbo.TblFatora WHERE SourcePrescriptionID=@p AND ISNULL(Del,0)<>1 ORDER BY FatoraID DESC", cn)
                        cmdInvoice.Parameters.Add("@p", SqlDbType.BigInt).Value = prescriptionId
                        Using reader = cmdInvoice.ExecuteReader()
                            If reader.Read() Then
                                existingFatoraId = AdmissionRoomChargeService.ToLong(reader(0))
                                existingDocType = AdmissionRoomChargeService.ToLong(reader(1))
                            End If
                        End Using
                    End Using
                End If
            End Using

            ' The state stays "none" when no invoice was found. "approved", "deleted" and "busy"
            ' return early with the existing IDs and never reach the UPDATE below, so the
            ' prescription's stored link is left as it was.
            Dim state = "none"
            If existingFatoraId > 0 Then state = ReadInvoiceState(cs, existingFatoraId, existingDocType)
            Select Case state
                Case "approved"
                    out.FatoraID = existingFatoraId
                    out.DocumentType = existingDocType
                    ' اعتماد فاتورة الصيدلية وجعلها أصلية: بعدها لا تعديل من الطبيب، ولا تُنشأ فاتورة أخرى.
                    out.Message = "اعتمدت الصيدلية فاتورة هذه الوصفة رقم " & existingFatoraId.ToString(CultureInfo.InvariantCulture) & "؛ أي تعديل عليها يتم من الصيدلية."
                    Return out
                Case "deleted"
                    ' إذا حذفت الصيدلية الفاتورة فالوصفة تُعتبر مُعالجة: لا تُنشأ فاتورة أخرى تلقائيًا.
                    out.FatoraID = existingFatoraId
                    out.DocumentType = existingDocType
                    out.Message = "حُذفت فاتورة الصيدلية رقم " & existingFatoraId.ToString(CultureInfo.InvariantCulture) & " لهذه الوصفة؛ لن تُنشأ غيرها تلقائيًا."
                    Return out
                Case "busy"
                    out.FatoraID = existingFatoraId
                    out.DocumentType = existingDocType
                    out.Message = "فاتورة الصيدلية مفتوحة لدى الصيدلية الآن؛ أعد حفظ الوصفة بعد إغلاقها لتحديث الأدوية."
                    Return out
            End Select

            ' BuildDraft reports its failures by setting out.Message and out.SkippedNoPrice, so
            ' those values are already filled in when it returns Nothing.
            Dim draft = BuildDraft(cs, prescriptionId, pharmacySheetId, sickNo, enterNo, out)
            If draft Is Nothing Then
                ' لا دواء بسعر صالح للبيع الآن (أو خطأ في الدفتر/المخزن/الحساب).
                ' إن كانت هناك فاتورة صيدلية معلقة سابقة فاتركها محفوظة كما هي؛
                ' وإلا رسّب الفحص التحذير في واجهة الطبيب ولا تُنشأ فاتورة فارغة.
                If state = "pending" AndAlso out.Message = "" Then
                    out.FatoraID = existingFatoraId
                    out.DocumentType = existingDocType
                    out.Message = "لم يعد في الوصفة دواء من المخزن؛ فاتورة الصيدلية المعلقة رقم " & existingFatoraId.ToString(CultureInfo.InvariantCulture) & " بقيت كما هي، وتُلغى من الصيدلية."
                End If
                Return out
            End If

            Dim err As String = ""
            ' A pending invoice keeps its FatoraID and DocumentType and only its lines are
            ' swapped. With state "none", a new invoice is saved and prescriptionId is passed
            ' along as its source.
            If state = "pending" Then
                If Not SilaInvoiceEntryService.ReplacePharmacyPendingLines(existingFatoraId, existingDocType, draft, err) Then
                    out.Message = err
                    Return out
                End If
                out.FatoraID = existingFatoraId
                out.DocumentType = existingDocType
                out.Replaced = True
            Else
                Dim saved = SilaInvoiceEntryService.SavePharmacyPendingInvoice(draft, prescriptionId, err)
                If saved Is Nothing Then
                    out.Message = err
                    Return out
                End If
                out.FatoraID = saved.FatoraID
                out.DocumentType = saved.DocumentType
                out.DocumentNo = saved.DocumentNo
                out.Created = True
            End If

            ' This UPDATE runs for both the replaced and the created invoice, on its own
            ' connection outside the save. If it fails after the save, the invoice stays saved
            ' while the outer Catch reports the error.
            Using cn As New SqlConnection(cs)
                cn.Open()
                Using cmd As New SqlCommand("UPDATE dbo.TblMedicalPrescription SET PharmacyFatoraID=@f,PharmacyDocumentType=@t,EditUser=@u,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE PrescriptionID=@p", cn)
                    cmd.Parameters.Add("@f", SqlDbType.BigInt).Value = out.FatoraID
                    cmd.Parameters.Add("@t", SqlDbType.BigInt).Value = out.DocumentType
                    cmd.Parameters.Add("@u", SqlDbType.BigInt).Value = userNo
                    cmd.Parameters.Add("@p", SqlDbType.BigInt).Value = prescriptionId
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            ' History logging has its own empty Catch, so a logging failure cannot turn a
            ' completed save into an error result.
            Try
                TelvaBexModule.SetUserHistory(out.DocumentType, out.FatoraID, If(out.Created, "إنشاء فاتورة صيدلية من وصفة", "تحديث فاتورة صيدلية من وصفة"), "فاتورة صيدلية معلقة رقم [ " & out.FatoraID & " ] من الوصفة رقم [ " & prescriptionId & " ] عند الساعة: " & Now & " ")
            Catch
            End Try
        Catch ex As Exception
            ' The result may already hold FatoraID and the Created or Replaced flag when this
            ' runs, so callers should read Message before trusting those fields.
            out.Message = "تعذر تجهيز فاتورة الصيدلية: " & ex.Message
        End Try
        Return out
    End Function

    ''' <summary>
    ''' Checks run in a fixed order. A missing row or Del=1 counts as deleted, then any DocumentWait
    ''' other than 1 counts as approved, then a non-zero FatoraBusy counts as busy. Example:
    ''' DocumentWait=0 with Del=1 gives "deleted" because Del is tested first, while DocumentWait=1,
    ''' FatoraBusy=0 and Del=0 gives "pending".
    ''' </summary>
    Private Shared Function ReadInvoiceState(cs As String, fatoraId As Long, documentType As Long) As String
        Using cn As New SqlConnection(cs)
            cn.Open()
            Using cmd As New SqlCommand("SELECT TOP(1) ISNULL(DocumentWait,0),ISNULL(FatoraBusy,0),ISNULL(Del,0) FROM dbo.TblFatora WHERE FatoraID=@f AND DocumentType=@t", cn)
                cmd.Parameters.Add("@f", SqlDbType.BigInt).Value = fatoraId
                cmd.Parameters.Add("@t", SqlDbType.BigInt).Value = documentType
                Using reader = cmd.ExecuteReader()
                    If Not reader.Read() Then Return "deleted"
                    If AdmissionRoomChargeService.ToLong(reader(2)) = 1 Then Return "deleted"
                    If AdmissionRoomChargeService.ToLong(reader(0)) <> 1 Then Return "approved"
                    If AdmissionRoomChargeService.ToLong(reader(1)) <> 0 Then Return "busy"
                    Return "pending"
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Builds the invoice draft from the sheet settings, the priced prescription lines and the
    ''' patient account. It returns Nothing after setting result.Message at the first step that
    ''' fails, and it adds unpriced item names to result.SkippedNoPrice.
    ''' </summary>
    Private Shared Function BuildDraft(cs As String, prescriptionId As Long, sheetId As Long, sickNo As Long, enterNo As Long, result As MedicalPharmacyOrderResult) As VelratoInvoiceEntryDraft
        Dim draft As New VelratoInvoiceEntryDraft With {
            .MainFormType = 1,
            .DocumentKind = "pharmacy_prescription",
            .CurrSarf = 1D
        }
        Using cn As New SqlConnection(cs)
            cn.Open()
            ' The configured sheet must exist, must not be deleted and must have DocumentType=1;
            ' its store, cost centre and type settings seed the draft.
            Using cmd As New SqlCommand("SELECT SheetID,ISNULL(SheetName,N''),ISNULL(TblNoName,N''),ISNULL(FatoraStoreID,0),ISNULL(FatoraSarType,0),ISNULL(FatoraTreeCostID,0),ISNULL(SkipSetItemOrHesabMelsavel,0) FROM dbo.TblSheet WHERE SheetID=@s AND ISNULL(Del,0)<>1 AND DocumentType=1", cn)
                cmd.Parameters.Add("@s", SqlDbType.BigInt).Value = sheetId
                Using reader = cmd.ExecuteReader()
                    If Not reader.Read() Then
                        result.Message = "دفتر الصيدلية المحدد في الإعدادات غير موجود أو ليس دفتر مبيعات."
                        Return Nothing
                    End If
                    draft.SheetId = CInt(AdmissionRoomChargeService.ToLong(reader(0)))
                    draft.SheetName = AdmissionRoomChargeService.ToText(reader(1))
                    draft.SheetTblNoName = AdmissionRoomChargeService.ToText(reader(2))
                    draft.StoreId = CInt(AdmissionRoomChargeService.ToLong(reader(3)))
                    draft.FatoraSarType = CInt(AdmissionRoomChargeService.ToLong(reader(4)))
                    draft.CostCenterId = CInt(AdmissionRoomChargeService.ToLong(reader(5)))
                    draft.SkipSetItemOrHesabMelsavel = AdmissionRoomChargeService.ToLong(reader(6)) <> 0
                End Using
            End Using
            ' A sheet with no store falls back to the store of the current user in TblUser, and
            ' the scalar query gives 0 when that user has no row.
            If draft.StoreId <= 0 Then
                Using cmdStore As New SqlCommand("SELECT ISNULL((SELECT TOP(1) StoreID FROM dbo.TblUser WHERE UserNo=@u),0)", cn)
                    cmdStore.Parameters.Add("@u", SqlDbType.BigInt).Value = MedicalClinicalSql.UserNo()
                    draft.StoreId = CInt(AdmissionRoomChargeService.ToLong(cmdStore.ExecuteScalar()))
                End Using
            End If
            If draft.StoreId <= 0 Then
                ' المخزن مطلوب لإنشاء فاتورة صحيحة؛ التحذير يجب أن يظهر للطبيب في واجهة الفحص.
                result.Message = "حدد مخزن دفتر الصيدلية في إعدادات الدفاتر؛ لم تُنشأ فاتورة الصيدلية."
                Return Nothing
            End If

            ' Reads the non-deleted lines whose item still exists, in prescription order
            ' (IDNumber). OUTER APPLY picks the item's default unit, or else its lowest UnitID. A
            ' UnitKmia of 0 or null becomes 1, and the line note is dose, route, frequency and
            ' duration joined by spaces and trimmed.
            Using cmd As New SqlCommand("SELECT v.PresItemID,ISNULL(i.ItemName,ISNULL(v.MedicationName,N'')) AS ItemName,ISNULL(i.ItemSar,0) AS ItemSar,ISNULL(v.PresQuantity,0) AS Quantity,ISNULL(u.UnitID,0) AS UnitID,ISNULL(u.UnitName,N'') AS UnitName,ISNULL(NULLIF(u.UnitKmia,0),1) AS UnitKmia,LTRIM(RTRIM(ISNULL(v.Dose,N'')+N' '+ISNULL(v.Route,N'')+N' '+ISNULL(v.Frquency,N'')+N' '+ISNULL(v.Duration,N''))) AS LineNote FROM dbo.TblPresVisit v JOIN dbo.TblItem i ON i.ItemID=v.PresItemID AND ISNULL(i.Del,0)<>1 OUTER APPLY (SELECT TOP(1) UnitID,UnitName,UnitKmia FROM dbo.TblUnity x WHERE x.ItemID=i.ItemID ORDER BY CASE WHEN x.UnitDefult=1 THEN 0 ELSE 1 END,x.UnitID) u WHERE v.PrescriptionID=@p AND ISNULL(v.PresItemID,0)>0 AND ISNULL(v.Del,0)=0 ORDER BY v.IDNumber", cn)
                cmd.Parameters.Add("@p", SqlDbType.BigInt).Value = prescriptionId
                Using reader = cmd.ExecuteReader()
                    Dim rowNum As Integer = 0
                    While reader.Read()
                        Dim itemName = AdmissionRoomChargeService.ToText(reader("ItemName"))
                        Dim itemSar = Convert.ToDecimal(reader("ItemSar"), CultureInfo.InvariantCulture)
                        Dim qty = Convert.ToDecimal(reader("Quantity"), CultureInfo.InvariantCulture)
                        ' A missing or non-positive quantity is billed as 1.
                        If qty <= 0 Then qty = 1D
                        ' لم يُضبط سعر بيع للدواء في بطاقة الصنف؛ لا نُنشئ فاتورة بأسعار صفرية من وراء الطبيب.
                        If itemSar <= 0 Then
                            result.SkippedNoPrice.Add(itemName)
                            Continue While
                        End If
                        ' rowNum grows only for lines that are kept, so LineIndex has no gaps: if
                        ' the second of three lines has no price, the kept lines get 1 and 2.
                        rowNum += 1
                        draft.Items.Add(New VelratoInvoiceEntryLineDraft With {
                            .LineIndex = rowNum,
                            .ItemId = CInt(AdmissionRoomChargeService.ToLong(reader("PresItemID"))),
                            .ItemName = itemName,
                            .ItemText = itemName,
                            .UnitID = CInt(AdmissionRoomChargeService.ToLong(reader("UnitID"))),
                            .UnitName = AdmissionRoomChargeService.ToText(reader("UnitName")),
                            .UnitKmia = Convert.ToDecimal(reader("UnitKmia"), CultureInfo.InvariantCulture),
                            .FatoraKmia = qty,
                            .Price = itemSar,
                            .Note = AdmissionRoomChargeService.ToText(reader("LineNote"))
                        })
                    End While
                End Using
            End Using
        End Using
        ' With no priced lines, the message names the skipped items. It stays empty when there
        ' were no stock items at all, which lets EnsurePendingInvoice tell the two cases apart.
        If draft.Items.Count = 0 Then
            ' لا تُنشأ فاتورة صيدلية بلا أي دواء؛ التحذير يجب أن يظهر للطبيب في واجهة الفحص.
            result.Message = If(result.SkippedNoPrice.Count > 0, "أدوية الوصفة بلا سعر بيع في بطاقة الصنف؛ لم تُنشأ فاتورة الصيدلية: " & String.Join("، ", result.SkippedNoPrice), "")
            Return Nothing
        End If
        Dim accountMessage As String = ""
        ' The patient account is resolved only once at least one line exists, so prescriptions
        ' that produce no invoice never reach EnsurePatientAccount.
        Dim accountId = HospitalPatientAccount.EnsurePatientAccount(sickNo, accountMessage)
        If accountId <= 0 Then
            result.Message = If(accountMessage = "", "تعذر تحديد حساب المريض؛ لم تُنشأ فاتورة الصيدلية.", accountMessage)
            Return Nothing
        End If
        draft.AccountId = CInt(accountId)
        ' The currency is the system currency, matching the CurrSarf of 1 set when the draft was
        ' created.
        draft.CurrID = CInt(AdmissionRoomChargeService.ToLong(TelvaBexModule.SysCurrID))
        ' The header note carries the prescription and case numbers, with the admission part added
        ' only when enterNo is above 0; for example, enterNo 0 leaves the suffix out.
        draft.Note = "وصفة رقم " & prescriptionId.ToString(CultureInfo.InvariantCulture) & " للحالة " & sickNo.ToString(CultureInfo.InvariantCulture) & If(enterNo > 0, " - دخول " & enterNo.ToString(CultureInfo.InvariantCulture), "")
        Return draft
    End Function
End Class
