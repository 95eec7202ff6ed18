' Holds the invoice form's caller-set selections (patient, admission, clinic, doctor, room,
' invoice type) as plain property wrappers over backing fields, caches hospital lookup queries,
' fixes the invoice-type box from FatType, and writes the saved invoice's journal. save_qaid takes
' its amounts from the form's text boxes and looks up each account inside the journal writer's
' transaction. It then deletes the invoice's earlier journal rows, inserts the new balanced lines,
' optionally splits the collection debit for a settlement, recomputes balances and commits. Cached
' lookups persist until ClearHospitalLookupCache empties all four dictionaries.
Partial Public Class FrmSickFatora

    Public Property Frm_load As Int64
        Get
            Return _Frm_load
        End Get
        Set(value As Int64)
            _Frm_load = value
        End Set
    End Property

    Public Property SelectedSickNo As Int64
        Get
            Return _SelectedSickNo
        End Get
        Set(value As Int64)
            _SelectedSickNo = value
        End Set
    End Property

    Public Property FatNo As Int64
        Get
            Return _FatNo
        End Get
        Set(value As Int64)
            _FatNo = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as Object; save_qaid converts it with OBJ.ToDec both to find the invoice's existing
    ''' journal rows and to stamp DocumentType on the new ones.
    ''' </summary>
    Public Property DocumentType_Sheet As Object
        Get
            Return _DocumentType_Sheet
        End Get
        Set(value As Object)
            _DocumentType_Sheet = value
        End Set
    End Property

    Public Property SelectedEnterNo As Int64
        Get
            Return _SelectedEnterNo
        End Get
        Set(value As Int64)
            _SelectedEnterNo = value
        End Set
    End Property

    Public Property SelectedSourceEncounterID As Int64
        Get
            Return _SelectedSourceEncounterID
        End Get
        Set(value As Int64)
            _SelectedSourceEncounterID = value
        End Set
    End Property

    Public Property FatType As String
        Get
            Return _FatType
        End Get
        Set(value As String)
            _FatType = value
        End Set
    End Property

    Public Property SelectedEiadaTypeNo As Int64
        Get
            Return _SelectedEiadaTypeNo
        End Get
        Set(value As Int64)
            _SelectedEiadaTypeNo = value
        End Set
    End Property

    Public Property SelectedEiadaNo As Int64
        Get
            Return _SelectedEiadaNo
        End Get
        Set(value As Int64)
            _SelectedEiadaNo = value
        End Set
    End Property

    Public Property SelectedDocNo As Int64
        Get
            Return _SelectedDocNo
        End Get
        Set(value As Int64)
            _SelectedDocNo = value
        End Set
    End Property

    Public Property SelectedEiadaTypeName As String
        Get
            Return _SelectedEiadaTypeName
        End Get
        Set(value As String)
            _SelectedEiadaTypeName = value
        End Set
    End Property

    Public Property SelectedEiadaName As String
        Get
            Return _SelectedEiadaName
        End Get
        Set(value As String)
            _SelectedEiadaName = value
        End Set
    End Property

    Public Property SelectedDocName As String
        Get
            Return _SelectedDocName
        End Get
        Set(value As String)
            _SelectedDocName = value
        End Set
    End Property

    Public Property RoomId As Long
        Get
            Return _RoomId
        End Get
        Set(value As Long)
            _RoomId = value
        End Set
    End Property

    Public Property RoomKmia As Long
        Get
            Return _RoomKmia
        End Get
        Set(value As Long)
            _RoomKmia = value
        End Set
    End Property

    Public Property RoomPriceOverride As Decimal
        Get
            Return _RoomPriceOverride
        End Get
        Set(value As Decimal)
            _RoomPriceOverride = value
        End Set
    End Property

    ' Lookups repeated while the grid prices its lines are read once per query until the cache is cleared.
    Private Function GetHospitalValue(query As String, field As String) As String
        ' The null character separates field from query so that field "ab" with query "c" and
        ' field "a" with query "bc" get different keys.
        Dim key As String = field & ControlChars.NullChar & query
        Dim value As String = Nothing
        ' A stored Nothing still counts as a hit, so a lookup that returned Nothing is not queried
        ' again until the cache is cleared.
        If HospitalScalarCache.TryGetValue(key, value) Then Return value
        value = OBJ.GetValue(query, field)
        HospitalScalarCache(key) = value
        Return value
    End Function

    Private Function GetHospitalDataTable(query As String) As DataTable
        Dim table As DataTable = Nothing
        ' The same DataTable instance goes to every caller, so a caller that edits its rows
        ' changes the cached copy for later callers too.
        If HospitalTableCache.TryGetValue(query, table) Then Return table
        table = OBJ.GetDataTable(query)
        HospitalTableCache(query) = table
        Return table
    End Function

    ''' <summary>
    ''' Also empties the two master-data caches, so one call drops every cached hospital lookup.
    ''' </summary>
    Private Sub ClearHospitalLookupCache()
        HospitalScalarCache.Clear()
        HospitalTableCache.Clear()
        HospitalMasterScalarCache.Clear()
        HospitalMasterTableCache.Clear()
    End Sub
    ''' <summary>
    ''' The invoice-type box shows whether this is a services invoice or an admission (Ewa_Fat)
    ''' invoice. The type follows the admission number, so the box is not chosen by hand.
    ''' </summary>
    Private Sub ewa_setting()
        ' Any other FatType, including Nothing, selects index 0.
        ComboBoxEdit1.SelectedIndex = If(FatType = "Ewa_Fat", 1, 0)
        ComboBoxEdit1.Enabled = False
    End Sub

    ''' <summary>
    ''' Writes the journal lines of the saved invoice under its header (QaidID) in one transaction:
    ''' debits are the collected amount (cash box, or the card account for a card invoice with no
    ''' split), the insurer's part, what the patient still owes and the allowed discount; credits
    ''' are the clinic, doctor and investor shares, so both sides equal the invoice total. A
    ''' settled card share is then moved off the cash line. LastQaidSaveSucceeded stays False on
    ''' any failure, and then nothing is changed.
    ''' </summary>
    Private Sub save_qaid()
        ' Reset first so that every early exit through the Catch leaves the flag False.
        LastQaidSaveSucceeded = False
        Dim failure As String = ""
        Dim oldAccounts As New DataTable()
        ' Declared outside the Try so the balance refresh after it can use the header number.
        Dim qaid As Long = CLng(OBJ.ToDec(QaidID.Text, Nothing))
        Try
            Dim fatora As Long = CLng(OBJ.ToDec(FatoraID.Text, Nothing))
            ' A zero or negative number means the header or invoice has no number yet; this stops
            ' before any database work.
            If qaid <= 0 OrElse fatora <= 0 Then Throw New InvalidOperationException("رقم القيد أو الفاتورة غير محدد")
            Dim invoiceTotal As Decimal = OBJ.ToDec(total.Text, Nothing)
            Dim discount As Decimal = OBJ.ToDec(alkhasm.Text, Nothing)
            ' A deferred invoice counts nothing as collected, so the whole remainder falls to the
            ' patient line.
            Dim paid As Decimal = If(CurrentPayMethodValue() = HospitalPayMethodDeferred, 0D, CDec(OBJ.ToDec(total_almadfo.Text, Nothing)))
            Dim insured As Boolean = ch_company.Checked AndAlso OBJ.ToDec(ComNo.Text, Nothing) <> 0
            ' The insurer owes what the patient's paid amounts (total_almadfo.Tag) leave of the total.
            Dim companyPart As Decimal = If(insured, Math.Max(invoiceTotal - CDec(OBJ.ToDec(total_almadfo.Tag, Nothing)), 0D), 0D)
            ' Example: total 1000, discount 50, paid 300, insurer 400 gives patient 250, so the
            ' debits 300+400+250+50 equal 1000. If paid plus insurer exceeds the total less
            ' discount, this is negative and becomes a credit.
            Dim patientPart As Decimal = invoiceTotal - discount - paid - companyPart
            Dim doctorShare As Decimal = OBJ.ToDec(all_doc_sar.Text, Nothing)
            Dim investorShare As Decimal = OBJ.ToDec(all_mostatmer_sar.Text, Nothing)
            ' Example: doctor 200 and investor 100 leave the clinic 700, so the credits also total
            ' 1000.
            Dim clinicShare As Decimal = invoiceTotal - doctorShare - investorShare

            ' The transaction below needs an open connection.
            If OBJ.SQLconn.State <> ConnectionState.Open Then OBJ.SQLconn.Open()
            Using journal = VelratoHospitalJournalWriter.Begin(OBJ.SQLconn)
                If journal Is Nothing Then Throw New InvalidOperationException("تعذر بدء معاملة القيد")
                Dim tx = journal.Transaction
                ' Every lookup runs on the same connection and transaction as the journal, because
                ' SqlClient rejects a command on a connection with a pending transaction unless it
                ' is enlisted in it.
                Dim readTree = Function(sql As String, key As Decimal) As Long
                                   Using cmd As New SqlClient.SqlCommand(sql, OBJ.SQLconn, tx)
                                       cmd.Parameters.AddWithValue("@no", key)
                                       Return CLng(OBJ.ToDec(cmd.ExecuteScalar(), Nothing))
                                   End Using
                               End Function
                Dim collectionTree As Long
                ' If none of the three branches below applies, collectionTree stays 0, and the
                ' check in the loop rejects it only when the paid amount is not zero.
                If CurrentPayMethodValue() = HospitalPayMethodLegacyCard AndAlso Not HospitalSettlementApplied Then
                    ' Same order as the settlement screen offers the card account.
                    If UserDr IsNot Nothing AndAlso OBJ.ToDec(UserDr("CardKhazenaID"), Nothing) <> 0 Then
                        collectionTree = CLng(OBJ.ToDec(UserDr("CardKhazenaID"), Nothing))
                    ElseIf TreeDr IsNot Nothing AndAlso TreeDr.Table.Columns.Contains("TreeID_HospitalVisa") Then
                        collectionTree = CLng(OBJ.ToDec(TreeDr("TreeID_HospitalVisa"), Nothing))
                    ElseIf TreeDr IsNot Nothing Then
                        collectionTree = CLng(OBJ.ToDec(TreeDr("TreeID_CardKhazena"), Nothing))
                    End If
                Else
                    ' With a settlement applied, the cash box takes the whole paid amount here,
                    ' and SplitHospitalCollectionDebit later moves the card share off it.
                    collectionTree = SilaShiftService.GetUserKhazenaID(-1)
                End If
                Dim clinicNo As Decimal = OBJ.ToDec(EiadaNo.Text, Nothing)
                ' Each tuple holds the label used in the error message, the account, and a signed
                ' amount, positive for debit. An uninsured invoice gets account 0 with amount 0,
                ' which the loop skips.
                Dim lines As New List(Of Tuple(Of String, Long, Decimal)) From {
                    Tuple.Create("حساب التحصيل", collectionTree, paid),
                    Tuple.Create("حساب شركة التأمين", If(insured, readTree("SELECT TreeID FROM TblCompany WHERE ComNo=@no", OBJ.ToDec(ComNo.Text, Nothing)), 0L), companyPart),
                    Tuple.Create("حساب الحالة", CLng(OBJ.ToDec(TreeID.Text, Nothing)), patientPart),
                    Tuple.Create("حساب الخصم المسموح", If(TreeDr Is Nothing, 0L, CLng(OBJ.ToDec(TreeDr("TreeID_AlKhasmAlMasmoh"), Nothing))), discount),
                    Tuple.Create("حساب القسم", readTree("SELECT TreeID FROM TblEiada WHERE EiadaNo=@no", clinicNo), -clinicShare),
                    Tuple.Create("حساب الطبيب", readTree("SELECT TreeID FROM TblDoctor WHERE DocNo=@no", OBJ.ToDec(DocNo.Text, Nothing)), -doctorShare),
                    Tuple.Create("حساب المستثمر", readTree("SELECT MostatmerNum FROM TblEiada WHERE EiadaNo=@no", clinicNo), -investorShare)}

                ' Accounts are read before the delete so that RefreshAccountsLeftHospitalJournal
                ' can recompute those the new lines no longer touch. Matching on document type and
                ' ID also catches rows for this invoice filed under another header.
                Using cmd As New SqlClient.SqlCommand("SELECT DISTINCT TreeID FROM TblQaid WHERE QaidID=@qaid OR (DocumentType=@type AND DocumentID=@id)", OBJ.SQLconn, tx)
                    cmd.Parameters.AddWithValue("@qaid", qaid)
                    cmd.Parameters.AddWithValue("@type", OBJ.ToDec(DocumentType_Sheet, Nothing))
                    cmd.Parameters.AddWithValue("@id", fatora)
                    Using reader = cmd.ExecuteReader()
                        oldAccounts.Load(reader)
                    End Using
                End Using
                ' Uses the same condition as the read above, so the accounts collected are exactly
                ' those of the deleted rows.
                Using cmd As New SqlClient.SqlCommand("DELETE FROM TblQaid WHERE QaidID=@qaid OR (DocumentType=@type AND DocumentID=@id)", OBJ.SQLconn, tx)
                    cmd.Parameters.AddWithValue("@qaid", qaid)
                    cmd.Parameters.AddWithValue("@type", OBJ.ToDec(DocumentType_Sheet, Nothing))
                    cmd.Parameters.AddWithValue("@id", fatora)
                    cmd.ExecuteNonQuery()
                End Using

                ' Invariant culture keeps '.' as the decimal separator in the column text whatever
                ' the user's locale.
                Dim inv = Globalization.CultureInfo.InvariantCulture
                ' Appended unchanged to every line, so all rows carry the same patient, admission,
                ' clinic, doctor and document references.
                Dim rowMetadata = ", SickNo=" & CDec(OBJ.ToDec(SickNo.Text, Nothing)).ToString(inv) & ", EnterNo=" & CDec(OBJ.ToDec(EnterNo.Text, Nothing)).ToString(inv) &
                                  ", EiadaNo=" & clinicNo.ToString(inv) & ", DocNo=" & CDec(OBJ.ToDec(DocNo.Text, Nothing)).ToString(inv) &
                                  ", CurrSarf=1, Note=فاتورة خدمة رقم: " & fatora.ToString(inv) & ", Del=0, DocumentType=" & CDec(OBJ.ToDec(DocumentType_Sheet, Nothing)).ToString(inv) &
                                  ", DocumentID=" & fatora.ToString(inv) & ", TreeCostID=0, DocumentWait=0, CurrID=" & CDec(OBJ.ToDec(SysCurrID, Nothing)).ToString(inv)
                For Each line In lines
                    ' Positive amounts are debits and negative ones credits; zero lines are not written.
                    Dim amount As Decimal = Math.Round(line.Item3, 3, MidpointRounding.AwayFromZero)
                    If amount = 0D Then Continue For
                    ' The account is checked only for lines that will be written, so an unresolved
                    ' account with a zero amount is accepted.
                    If line.Item2 <= 0 Then Throw New InvalidOperationException(line.Item1 & " غير محدد")
                    ' Example: -700 gives ma "0" and da "700", while 300 gives ma "300" and da
                    ' "0"; the currency columns get the same values.
                    Dim ma As String = Math.Max(amount, 0D).ToString(inv), da As String = Math.Max(-amount, 0D).ToString(inv)
                    Dim lineError = journal.InsertRow("TblQaid", "QaidID=" & qaid.ToString(inv) & ", TreeID=" & line.Item2.ToString(inv) &
                                                      ", ma=" & ma & ", da=" & da & ", Currma=" & ma & ", Currda=" & da & rowMetadata)
                    ' Throwing here leaves the Using before Commit, so none of the inserted rows
                    ' are committed.
                    If lineError <> "" Then Throw New InvalidOperationException(lineError)
                Next
                ' Runs after all lines are inserted because it moves part of the collection line
                ' written above.
                If HospitalSettlementApplied Then
                    Dim splitError = SplitHospitalCollectionDebit(qaid, collectionTree, tx)
                    If splitError <> "" Then Throw New InvalidOperationException(splitError)
                End If
                ' Runs in the same transaction before the commit, so it sees the uncommitted rows.
                TelvaBexModule.SetTreeMelsavelByQaidSync(qaid, OBJ.SQLconn, tx)
                Dim commitError = journal.Commit()
                If commitError <> "" Then Throw New InvalidOperationException(commitError)
            End Using
            ' Reached only after a commit that returned no error.
            LastQaidSaveSucceeded = True
        Catch ex As Exception
            failure = ex.Message
        End Try
        ' On failure the message is shown and the refresh is skipped, since the old accounts were
        ' not changed.
        If Not LastQaidSaveSucceeded Then
            FrmVelratoErrorDetails.ShowOpaqueFailure("تعذر حفظ قيد الفاتورة؛ لم يتغير القيد. راجع الحسابات ثم أعد الحفظ.", "خطأ في حفظ قيد فاتورة الخدمة" & vbNewLine & failure, "FrmSickFatora.save_qaid", Me, MessageBoxIcon.Warning)
            Return
        End If
        ' Accounts that dropped out of the rewritten journal get their balances recomputed too.
        RefreshAccountsLeftHospitalJournal(oldAccounts, qaid)
    End Sub

End Class
