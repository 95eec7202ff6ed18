' Turns each queued branch-outbox row for a category, a branch party link, or an account or item
' card into a create or update request, or settles the row without one. Each Process routine reads
' the live database row and hands missing or soft-deleted rows to CardGone. Otherwise it builds a
' closure that turns a ref, a device and a capture time into a JSON body. That closure is run once
' with fixed placeholders to get a content hash, then passed to SealOrReplace with the kind, the
' owner user and the local date. Rows that depend on something created after the baseline marks
' (_treeMark, _itemMark, _partyMarks) stay queued through Stay, and every outcome is counted in
' _result.
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaBranchOutbox

    Partial Private NotInheritable Class Builder

        ' ختما الدليل والأصناف: ما دونهما موجود قبل الجلسة.
        ' رقم إصدار نسخة السيرفر (لإخفاء الميزات التي لا تدعمها نسختها).

        ' رقم أحدث علاقة فرع أُنشئت بعد الختم للحساب <paramref name="accountId"/>،
        ' أو 0 إن لم توجد.
        Private Function BranchPartyLinkOf(ByVal accountId As Long) As Long
            ' Index 1 of the party marks is the baseline for party links. A negative mark means no
            ' baseline exists, so no link counts as new.
            Dim mark = _partyMarks.Value()(1)
            If mark < 0 Then Return 0
            ' The OBJECT_ID guard returns 0 when the link table does not exist. Otherwise the
            ' highest LinkID above the mark for this account wins: with mark 40 and links 38, 41
            ' and 45, the result is 45.
            Dim direct = ScalarOf("IF OBJECT_ID(N'dbo.TblPartyLink', N'U') IS NULL SELECT CAST(0 AS bigint) ELSE " &
                                  "SELECT ISNULL((SELECT TOP(1) LinkID FROM dbo.TblPartyLink " &
                                  "WHERE TreeID = @a AND LinkID > @m ORDER BY LinkID DESC), 0)",
                                  "@a", accountId, "@m", mark)
            ' A null or DBNull scalar is read as no link.
            If direct Is Nothing OrElse IsDBNull(direct) Then Return 0
            Return Convert.ToInt64(direct, Inv)
        End Function

        ' التصنيف يُرسَل إنشاءً، بمرجع أبيه إن كان الأب جديدًا أو برقمه.
        Private Sub ProcessCategory(ByVal row As Row)
            ' ISNULL keeps Del and SaveUser numeric when those columns hold NULL, so the checks
            ' below read 0.
            Dim info = Table("SELECT CategoryName, ParentCategoryID, ISNULL(Del, 0) Del, " &
                             "ISNULL(SaveUser, 0) SaveUser FROM dbo.TblItemCategory WHERE CategoryID = @k",
                             "@k", row.KeyId)
            ' A missing category row and a soft-deleted one are handled the same way, by CardGone.
            If info.Rows.Count = 0 OrElse VelratoBranchOutboxReader.Lng(info.Rows(0)("Del")) <> 0 Then
                CardGone(row)
                Return
            End If
            Dim capture As New SilaOfflineCategoryCapture With {
                .Name = TxtOf(info.Rows(0), "CategoryName")
            }
            Dim parent = VelratoBranchOutboxReader.Lng(info.Rows(0)("ParentCategoryID"))
            If parent > 0 Then
                Try
                    ' CardRef returns a ref only for a parent that is itself new. An empty ref
                    ' means the body refers to the parent by its number instead.
                    Dim ref = CardRef("G", parent)
                    If ref.Length > 0 Then
                        capture.ParentRef = ref
                    Else
                        ' The id is capped at Integer.MaxValue before CInt, so a larger id is
                        ' clamped instead of overflowing.
                        capture.ParentId = CInt(Math.Min(CLng(Integer.MaxValue), parent))
                    End If
                Catch ex As CardStaysException
                    ' If CardRef throws, the parent cannot be referenced yet, so the category
                    ' waits in the queue.
                    Stay(row, ReasonNewCategory)
                    Return
                End Try
            End If
            ' The closure writes into the shared capture object on every call. The later call with
            ' the real ref, device and stamp overwrites the placeholder values used for hashing.
            Dim createBody As Func(Of String, String, Date, String) =
                Function(ref As String, device As String, stamp As Date) As String
                    capture.Ref = ref : capture.Device = device : capture.CapturedUtc = stamp
                    Return SilaOfflinePayloads.BuildCategory(capture)
                End Function
            ' The body is built with a fixed ref, device and stamp, so the hash depends only
            ' on the content and equal content gives equal hashes.
            Dim fixedAddress = createBody.Invoke("0-00", "00", FixedStamp)
            Dim pathHash = VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(
                               System.Text.Encoding.UTF8.GetBytes(fixedAddress)))
            ' SaveUser is clamped into 0..Integer.MaxValue: -3 becomes 0 and 3000000000 becomes
            ' 2147483647, so CInt cannot overflow.
            Dim saveUser = CInt(Math.Max(0L, Math.Min(CLng(Integer.MaxValue), VelratoBranchOutboxReader.Lng(info.Rows(0)("SaveUser")))))
            ' The date is local time formatted with the invariant culture, so the string does not
            ' change with regional settings.
            SealOrReplace(row, "category.create", createBody, saveUser,
                          DateTime.Now.ToString("yyyy-MM-dd", Inv), pathHash, Nothing)
        End Sub

        ' علاقة الفرع تُرسَل إنشاءً؛ حساب التحكّم المنشأ بعد الختم يُبقيها في الطابور.
        Private Sub ProcessParty(ByVal row As Row)
            ' The LEFT JOIN keeps the link even when its party row is missing; the party columns
            ' are then DBNull.
            Dim info = Table("SELECT l.PartyID, l.TreeID, l.ControlTreeID, " &
                             "ISNULL(l.Del, 0) Del, ISNULL(l.SaveUser, 0) SaveUser, " &
                             "p.PartyName, p.Email, p.TaxNo, p.Phone2, p.Note " &
                             "FROM dbo.TblPartyLink l LEFT JOIN dbo.TblParty p ON p.PartyID = l.PartyID " &
                             "WHERE l.LinkID = @k", "@k", row.KeyId)
            If info.Rows.Count = 0 OrElse VelratoBranchOutboxReader.Lng(info.Rows(0)("Del")) <> 0 Then
                CardGone(row)
                Return
            End If
            Dim li = info.Rows(0)
            Dim cid = VelratoBranchOutboxReader.Lng(li("ControlTreeID"))
            ' A control account with no id cannot be referenced yet, so the link waits; the same
            ' holds for one created after the account mark. With a negative mark, only the
            ' missing-id case holds the link.
            If cid <= 0 OrElse (_treeMark >= 0 AndAlso cid > _treeMark) Then
                Stay(row, ReasonNewCard)
                Return
            End If
            Dim capture As New VelratoBranchPartyCreate With {.ControlId = cid}
            Dim partyId = VelratoBranchOutboxReader.Lng(li("PartyID"))
            ' Index 0 of the party marks is the party baseline. With mark 500, party 520 is sent
            ' with its details and party 480 only by id. With a negative mark, every party is sent
            ' by id.
            Dim partyMark = _partyMarks.Value()(0)
            If partyMark >= 0 AndAlso partyId > partyMark Then
                ' جديد: تُرسَل معلوماته كاملة.
                capture.Name = TxtOf(li, "PartyName")
                capture.Email = TxtOf(li, "Email")
                capture.TaxNumber = TxtOf(li, "TaxNo")
                capture.Phone = TxtOf(li, "Phone2")
                capture.Note = TxtOf(li, "Note")
            Else
                capture.PartyId = partyId
            End If
            Dim createBody As Func(Of String, String, Date, String) =
                Function(ref As String, device As String, stamp As Date) As String
                    capture.Ref = ref : capture.Device = device : capture.CapturedUtc = stamp
                    Return SilaBranchReplayPayloads.BuildPartyCreate(capture)
                End Function
            Dim fixedAddress = createBody.Invoke("0-00", "00", FixedStamp)
            Dim pathHash = VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(
                                System.Text.Encoding.UTF8.GetBytes(fixedAddress)))
            ' الراوي = صاحب العلاقة.
            Dim saveUser = CInt(Math.Max(0L, Math.Min(CLng(Integer.MaxValue), VelratoBranchOutboxReader.Lng(li("SaveUser")))))
            SealOrReplace(row, "party.create", createBody, saveUser,
                          DateTime.Now.ToString("yyyy-MM-dd", Inv), pathHash, Nothing)
        End Sub

        ' مرجع وحدة الصنف لطلب التغيير: الأساسية -> "default"، الإضافية ->
        ' uN بموضعها بين الوحدات الإضافية؛ والصنف بلا مرجع -> "".
        Private Function ItemRefAnswer(ByVal itemId As Long, ByVal unitId As Long) As String
            ' If the item has no ref, the caller gets an empty answer.
            Dim ir = CardRef("I", itemId)
            If ir.Length = 0 Then Return String.Empty
            Dim uref = "default"
            If unitId > 0L Then
                ' Position counts the item's non-default units with a smaller UnitID, plus one.
                ' With units 10 (default), 12 and 15, unit 15 counts only unit 12, giving position
                ' 2 and "u2".
                Dim uinfo = Table("SELECT TOP(1) CASE WHEN ISNULL(UnitDefult,0) = 1 THEN 1 ELSE 0 END IsDefault, " &
                                  "(SELECT COUNT(*) FROM dbo.TblUnity u2 WHERE u2.ItemID = u1.ItemID " &
                                  "AND u2.UnitID < u1.UnitID AND ISNULL(u2.UnitDefult,0) = 0) + 1 Position " &
                                  "FROM dbo.TblUnity u1 WHERE u1.ItemID = @i AND u1.UnitID = @u",
                                  "@i", itemId, "@u", unitId)
                ' A unit that is not found, or is the default one, keeps "default".
                If uinfo.Rows.Count > 0 AndAlso Convert.ToInt32(uinfo.Rows(0)("IsDefault"), Inv) = 0 Then _
                    uref = "u" & Convert.ToInt64(uinfo.Rows(0)("Position"), Inv).ToString(Inv)
            End If
            ' The answer has the form "itemref|default" or "itemref|u2".
            Return ir & "|" & uref
        End Function

        ''' <summary>
        ''' Handles an account ("A") or item card. Cards at or below their family's baseline mark
        ''' become updates built from changed fields; newer cards become creates. Both first pass
        ''' checks for deletion, new party links and server version limits.
        ''' </summary>
        Private Sub ProcessCard(ByVal row As Row)
            ' First throws when no spec matches the family, so every family that reaches here
            ' needs a CardSpecs entry.
            Dim spec = CardSpecs.First(Function(s) s.Family = row.Family)
            Dim ceiling = If(row.Family = "A", _treeMark, _itemMark)
            ' With _itemMark 900, item 850 existed at the baseline and becomes item.update, while
            ' item 950 becomes item.create. A negative mark makes every card a create.
            Dim baselined = (ceiling >= 0 AndAlso row.KeyId <= ceiling)
            ' SELECT * returns every column so the body builders and the SaveUser check below can
            ' read whatever the table has. Del is read without a Contains check, so each spec
            ' table must have that column.
            Dim findCardRow = Table("SELECT * FROM dbo." & spec.Table & " WHERE " & spec.Key & " = @k",
                                    "@k", row.KeyId)
            If findCardRow.Rows.Count = 0 OrElse VelratoBranchOutboxReader.Lng(findCardRow.Rows(0)("Del")) <> 0 Then
                ' التعريف محذوف أو لم يعد موجودًا.
                CardGone(row)
                Return
            End If
            Dim createBody As Func(Of String, String, Date, String)
            Dim kind As String
            If baselined Then
                kind = If(row.Family = "A", "account.update", "item.update")
                Try
                    createBody = CardUpdateBody(row, spec, findCardRow.Rows(0))
                Catch ex As CardStaysException
                    Stay(row, ex.Reason)
                    Return
                End Try
                ' CardUpdateBody returns Nothing when no compared field changed and there are no
                ' units, barcodes or slabs.
                If createBody Is Nothing Then
                    ' لا تغيير يُرسَل: يُثبَّت الصف دون طلب.
                    Run("UPDATE dbo.TblVelratoBranchOutbox SET State = 2" &
                        ", Reason = NULL, BuiltChangeNo = @c WHERE Family = @f AND KeyId = @k",
                        "@c", row.ChangeNo, "@f", row.Family, "@k", row.KeyId)
                    _result.NothingToSend += 1
                    Return
                End If
            Else
                ' حساب تتبعه علاقة فرع جديدة: لا يُرسَل إنشاؤه وحده.
                If row.Family = "A" AndAlso BranchPartyLinkOf(row.KeyId) > 0L Then
                    ' State 2 with BuiltChangeNo marks this change as handled, so the account is
                    ' not sent as a separate create while a newer link exists.
                    Run("UPDATE dbo.TblVelratoBranchOutbox SET State = 2" &
                        ", Reason = NULL, BuiltChangeNo = @c WHERE Family = @f AND KeyId = @k",
                        "@c", row.ChangeNo, "@f", row.Family, "@k", row.KeyId)
                    _result.NothingToSend += 1
                    Return
                End If
                kind = If(row.Family = "A", "account.create", "item.create")
                Try
                    createBody = CardCreateBody(row, spec, findCardRow.Rows(0))
                Catch ex As CardStaysException
                    Stay(row, ex.Reason)
                    Return
                End Try
            End If
            Dim fixedAddress As String
            Try
                ' Building the body can still throw CardStaysException, so the placeholder call is
                ' guarded and the row stays instead of failing.
                fixedAddress = createBody.Invoke("0-00", "00", FixedStamp)
            Catch ex As CardStaysException
                Stay(row, ex.Reason)
                Return
            End Try
            ' نسخة السيرفر الأقدم ترفض تعديل تصنيف الصنف: يبقى الصف في الطابور.
            If baselined AndAlso row.Family = "I" AndAlso fixedAddress.Contains("""field"":""category""") AndAlso
               SilaBranchOutbox.CompanyRefusesKind(ItemCategoryEditKey, CompanyVersion) Then
                ' This check looks for a category change in the placeholder JSON text, and it
                ' applies only to updates.
                Stay(row, ReasonCompanyOlder)
                Return
            End If
            ' نسخة السيرفر الأقدم ترفض خانة slabs: يبقى الصف في الطابور.
            If row.Family = "I" AndAlso fixedAddress.Contains("""slabs"":[") AndAlso
               SilaBranchOutbox.CompanyRefusesKind(kind & SlabsFieldKey, CompanyVersion) Then
                Stay(row, ReasonCompanyOlder)
                Return
            End If
            Dim pathHash = VelratoOfflineCrypto.ToHex(VelratoOfflineCrypto.Sha256Bytes(
                                System.Text.Encoding.UTF8.GetBytes(fixedAddress)))
            ' SaveUser is optional for card tables; without that column the owner is 0.
            Dim saveUser As Long = If(findCardRow.Columns.Contains("SaveUser"),
                                      VelratoBranchOutboxReader.Lng(findCardRow.Rows(0)("SaveUser")), 0L)
            Dim ownerUser = CInt(Math.Max(0L, Math.Min(CLng(Integer.MaxValue), saveUser)))
            SealOrReplace(row, kind, createBody, ownerUser,
                          DateTime.Now.ToString("yyyy-MM-dd", Inv), pathHash, Nothing)
        End Sub

        ' التعريف محذوف: يُلغى الطلب المعلّق، أو يُثبَّت الصف، أو يبقى إن كان قد أُرسل.
        Private Sub CardGone(ByVal row As Row)
            ' State 1 with a positive Seq means a request is already sealed in the store. Other
            ' rows have nothing to withdraw and are settled as state 2 at the end.
            If row.State = 1 AndAlso row.Seq > 0L Then
                Dim info As SilaOfflineStateInfo = Nothing
                _bySeq.TryGetValue(row.Seq, info)
                ' A Seq missing from _bySeq is treated as still pending.
                Dim state = If(info Is Nothing, "pending", info.State)
                If state = "pending" Then
                    ' An already voided request skips the void call and goes straight to state 4.
                    If info Is Nothing OrElse Not info.Voided Then
                        Dim voidResult = _store.CaptureVoid(row.Seq, VoidReason, 0,
                                                            CInt(Math.Max(0L, Math.Min(CLng(Integer.MaxValue), _contract.BranchID))),
                                                            DateTime.Now.ToString("yyyy-MM-dd", Inv), AppVersionText.Value)
                        ' Any status other than 0 or AlreadyVoided leaves the row untouched and
                        ' counts it as NotFinished, so a later pass tries the void again.
                        If CInt(voidResult.Status) <> 0 AndAlso voidResult.Status <> VelratoOfflineVoidStatus.AlreadyVoided Then
                            _result.NotFinished += 1
                            Return
                        End If
                    End If
                    ' State 4 bumps Gen and clears SendState and Frozen together with the reason.
                    Run("UPDATE dbo.TblVelratoBranchOutbox SET State = 4" &
                        ", Reason = NULL, Gen = Gen + 1, BuiltChangeNo = @c, SendState = NULL, Frozen = 0 WHERE Family = @f AND KeyId = @k",
                        "@c", row.ChangeNo, "@f", row.Family, "@k", row.KeyId)
                    _result.Voided += 1
                    Return
                End If
                ' A failed request needs no void; the row is settled as state 2 with Gen bumped.
                If state = "failed" Then
                    Run("UPDATE dbo.TblVelratoBranchOutbox SET State = 2" &
                        ", Reason = NULL, Gen = Gen + 1, BuiltChangeNo = @c WHERE Family = @f AND KeyId = @k",
                        "@c", row.ChangeNo, "@f", row.Family, "@k", row.KeyId)
                    _result.NothingToSend += 1
                    Return
                End If
                ' Any other store state means the request has left the pending stage and cannot be
                ' withdrawn, so the row stays with ReasonChangedAfterSending.
                Run("UPDATE dbo.TblVelratoBranchOutbox SET State = 3" &
                    ", Reason = @r, BuiltChangeNo = @c WHERE Family = @f AND KeyId = @k",
                    "@r", ReasonChangedAfterSending, "@c", row.ChangeNo, "@f", row.Family, "@k", row.KeyId)
                _result.Stays += 1
                Return
            End If
            Run("UPDATE dbo.TblVelratoBranchOutbox SET State = 2" &
                ", Reason = NULL, BuiltChangeNo = @c WHERE Family = @f AND KeyId = @k",
                "@c", row.ChangeNo, "@f", row.Family, "@k", row.KeyId)
            _result.NothingToSend += 1
        End Sub

        ' جسم التعديل: مقارنة الحقول بنسختها المحفوظة قبل التغيير؛ Nothing إن لم يتغيّر شيء.
        Private Function CardUpdateBody(ByVal row As Row, ByVal spec As CardTableSpec, ByVal card As DataRow) As Func(Of String, String, Date, String)
            ' The before table holds one row per field name, with the text in ValueTxt and the
            ' binary form in ValueBin.
            Dim before = Table("SELECT Name, ValueTxt, ValueBin FROM dbo.TblVelratoBranchCardBefore WHERE Family = @f AND CardId = @k",
                               "@f", row.Family, "@k", row.KeyId)
            ' With no stored values there is nothing to compare against, so no update is sent.
            If before.Rows.Count = 0 Then Return Nothing
            Dim texts As New Dictionary(Of String, String)(StringComparer.Ordinal)
            Dim blobs As New Dictionary(Of String, Byte())()
            For Each beforeRow As DataRow In before.Rows
                Dim name = Convert.ToString(beforeRow("Name"), Inv)
                ' A NULL before-value compares as an empty string. A repeated name overwrites the
                ' earlier entry.
                texts(name) = If(IsDBNull(beforeRow("ValueTxt")), String.Empty, Convert.ToString(beforeRow("ValueTxt"), Inv))
                If Not IsDBNull(beforeRow("ValueBin")) Then
                    ' TryCast stores Nothing when ValueBin is not a byte array.
                    blobs(name) = TryCast(beforeRow("ValueBin"), Byte())
                End If
            Next
            Dim edit As New VelratoBranchCardEdit With {.CardId = row.KeyId}
            ' Only the exact text "1" marks the card as stopped before.
            If texts.ContainsKey("stopped") AndAlso texts("stopped") = "1" Then
                edit.StoppedBefore = True
            End If
            ' A field is compared only when its column exists and a before-value was captured for
            ' its key. The comparison is ordinal on the CardFieldText form, and the change carries
            ' the ChangeToken forms of both values.
            For Each field In spec.Fields
                If card.Table.Columns.Contains(field.Column) Then
                    Dim oldText As String = Nothing
                    If texts.TryGetValue(field.Key, oldText) Then
                        Dim newText = CardFieldText(field, card(field.Column))
                        If Not String.Equals(oldText, newText, StringComparison.Ordinal) Then
                            edit.Changes.Add(New VelratoBranchFieldChange(field.Key, ChangeToken(field, oldText), ChangeToken(field, newText)))
                        End If
                    End If
                End If
            Next
            For Each field In spec.ExtraFields
                If card.Table.Columns.Contains(field.Column) Then
                    Dim oldText As String = Nothing
                    If texts.TryGetValue(field.Key, oldText) Then
                        Dim newText = CardFieldText(field, card(field.Column))
                        ' Extra fields are compared the same way but recorded with raw texts. When
                        ' CardRef finds a ref for the new category, that ref goes into CategoryRef
                        ' and the new value is sent as "0". If several extra fields change, the
                        ' last ref wins.
                        If Not String.Equals(oldText, newText, StringComparison.Ordinal) Then
                            Dim categoryId = VelratoBranchOutboxReader.Lng(card(field.Column))
                            Dim categoryRef = CardRef("G", categoryId)
                            If categoryRef.Length > 0 Then
                                edit.CategoryRef = categoryRef
                                newText = "0"
                            End If
                            edit.Changes.Add(New VelratoBranchFieldChange(field.Key, oldText, newText))
                        End If
                    End If
                End If
            Next
            If row.Family = "I" Then
                ' FillItemEdit receives the binary before-values as well as the texts.
                FillItemEdit(edit, row.KeyId, card, texts, blobs)
            End If
            Dim slabs = If(row.Family = "I", SlabEdits(row.KeyId, texts), Nothing)
            ' Nothing is returned only when there are no field changes, units or barcodes, and the
            ' slabs are absent or empty.
            If edit.Changes.Count = 0 AndAlso edit.Units.Count = 0 AndAlso edit.Barcodes.Count = 0 Then
                If slabs Is Nothing OrElse slabs.Count = 0 Then
                    Return Nothing
                End If
            End If
            ' Every call shares the same edit object, and each call sets its ref, device and stamp
            ' before building.
            Return Function(ref As String, device As String, stamp As DateTime) As String
                       edit.Ref = ref : edit.Device = device : edit.CapturedUtc = stamp
                       If row.Family = "A" Then Return SilaBranchReplayPayloads.BuildAccountEdit(edit)
                       ' WithItemSlabs adds the slabs to the item body; slabs may be Nothing.
                       Return WithItemSlabs(SilaBranchReplayPayloads.BuildItemEdit(edit), slabs)
                   End Function
        End Function

    End Class

End Class
