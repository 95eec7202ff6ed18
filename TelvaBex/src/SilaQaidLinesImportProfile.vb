' Maps, checks and stores spreadsheet rows of journal-entry lines: account, debit and credit (or
' one amount with a side), currency and rate, cost center, project, work order and notes.
' ValidateRow checks each row on its own. ResolveLookups then resolves accounts and references
' against the database, proposes new accounts, computes normalized amounts, and checks that each
' entry balances, where an entry is the set of rows sharing an EntryRef. Rows pass their results
' forward in ResolvedIds and Parsed (TreeID, NewAccount, ParentID, CurrID, EffectiveRate,
' BaseDebit, BaseCredit, ProposalKey), and Save reads them back. SaveAsync runs Save on a worker,
' which creates the proposed accounts and commits every entry in one serializable transaction,
' either as new entries or appended to one open entry. A per-instance gate refuses overlapping
' saves, and after an uncertain or partly published commit it refuses every later save.
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Threading.Tasks

''' <summary>
''' The save gate and its flags are per instance, so two instances of this profile do not block each
''' other's saves.
''' </summary>
Friend NotInheritable Class SilaQaidLinesImportProfile
    Inherits SilaImportProfile

    ''' <summary>
    ''' Lock object guarding the three flags below. Every read and write of them happens inside
    ''' SyncLock on this object.
    ''' </summary>
    Private ReadOnly _nativeSaveGate As New Object()
    ''' <summary>
    ''' Set by TryEnterNativeSave on the calling thread and cleared by ExitNativeSave in the
    ''' worker's Finally, whatever the outcome of Save.
    ''' </summary>
    Private _nativeSaveInProgress As Boolean
    ''' <summary>
    ''' Set only by RememberCommitPublicationFailure and never cleared in this class. Once set,
    ''' TryEnterNativeSave refuses every later save on this instance, so a possibly committed import
    ''' cannot be run twice.
    ''' </summary>
    Private _nativeSaveNeedsReconcile As Boolean
    ''' <summary>
    ''' Meaningful only while the reconcile flag is set. It selects the refusal text: True means the
    ''' commit went through but a later step failed; False means the outcome of the commit is
    ''' unknown.
    ''' </summary>
    Private _nativeSaveKnownCommitted As Boolean

    ''' <summary>
    ''' The frozen copy made by CaptureSettings. Validation, lookups and Save read only this copy,
    ''' never the object the caller passed in.
    ''' </summary>
    Private ReadOnly _settings As VelratoQaidImportSettings
    ''' <summary>
    ''' Shared OptionalGroup tag that puts the Amount and Side columns in the same optional group.
    ''' SidedAmounts treats that pair as an alternative to separate Debit and Credit columns.
    ''' </summary>
    Public Const AmountSideGroup As String = "المبلغ والطرف"
    ''' <summary>
    ''' Built once in the constructor and returned unchanged by the Columns property.
    ''' </summary>
    Private ReadOnly _columns As IList(Of VelratoImportColumnDefinition)

    ''' <summary>
    ''' Reset to 0 at the start of each Save. It is set to the QaidID of the last group saved, and
    ''' only once the transaction has committed. A failed save therefore leaves it at 0.
    ''' </summary>
    Public Property LastQaidID As Long

    ''' <summary>
    ''' The subLedger flag changes only two display headings, those of ParentAccount and
    ''' AccountName. The field keys stay the same, so validation and save code works the same in
    ''' both modes. Account and AccountName share the Lookup "Account", and Debit, Credit and Amount
    ''' are marked for summary sums.
    ''' </summary>
    Private Shared Function BuildColumns(subLedger As Boolean) As IList(Of VelratoImportColumnDefinition)
        Dim columns As New List(Of VelratoImportColumnDefinition) From {
            New VelratoImportColumnDefinition("EntryRef", "رقم القيد", SilaImportColumnType.Text, False, "المرجع", "رقم المرجع", "Entry", "Ref", "Reference") With {.Width = 90},
            New VelratoImportColumnDefinition("EntryDate", "التاريخ", SilaImportColumnType.Date, False, "تاريخ القيد", "Date") With {.Width = 100},
            New VelratoImportColumnDefinition("ParentAccount", If(subLedger, "الحساب الإجمالي", "الحساب الرئيسي"), SilaImportColumnType.Text, False,
                                           "الحساب الرئيسي", "الحساب الأب", "الحساب الإجمالي", "الأستاذ", "اسم الأستاذ", "الحساب العام", "Parent Account", "Control Account") With {
                .Width = 180, .Lookup = "ParentAccount"},
            New VelratoImportColumnDefinition("Account", "الحساب", SilaImportColumnType.Text, False,
                                           "رقم الحساب", "كود الحساب", "Account", "Account No", "Account Number") With {.Width = 160, .Lookup = "Account"},
            New VelratoImportColumnDefinition("AccountName", If(subLedger, "اسم الحساب التحليلي", "اسم الحساب"), SilaImportColumnType.Text, False,
                                           "اسم الحساب", "الحساب التحليلي", "اسم الحساب التحليلي", "اسم العميل", "اسم المورد", "Account Name") With {
                .Width = 180, .Lookup = "Account"},
            New VelratoImportColumnDefinition("Debit", "مدين", SilaImportColumnType.Decimal, False, "منه", "Debit", "Dr") With {.SummarySum = True},
            New VelratoImportColumnDefinition("Credit", "دائن", SilaImportColumnType.Decimal, False, "له", "Credit", "Cr") With {.SummarySum = True},
            New VelratoImportColumnDefinition("Note", "البيان", SilaImportColumnType.Text, False, "الشرح", "ملاحظات", "Description") With {.Width = 220},
            New VelratoImportColumnDefinition("CostCenter", "مركز التكلفة", SilaImportColumnType.Text, False, "Cost Center", "TreeCost") With {.Lookup = "CostCenter"},
            New VelratoImportColumnDefinition("Project", "المشروع", SilaImportColumnType.Text, False, "Project") With {.Lookup = "Project"},
            New VelratoImportColumnDefinition("ProjectItem", "بند المشروع", SilaImportColumnType.Text, False, "البند", "Project Item") With {.Lookup = "ProjectItem"},
            New VelratoImportColumnDefinition("CurrName", "العملة", SilaImportColumnType.Text, False, "Currency") With {.Width = 90, .Lookup = "Currency"},
            New VelratoImportColumnDefinition("CurrSarf", "سعر الصرف", SilaImportColumnType.Decimal, False, "Rate", "Exchange Rate") With {.Width = 90},
            New VelratoImportColumnDefinition("WorkOrder", "أمر العمل", SilaImportColumnType.Text, False, "Work Order"),
            New VelratoImportColumnDefinition("EntryNote", "بيان القيد", SilaImportColumnType.Text, False, "شرح القيد") With {.Width = 180},
            New VelratoImportColumnDefinition("Amount", "المبلغ", SilaImportColumnType.Decimal, False, "القيمة", "Amount") With {.SummarySum = True, .OptionalGroup = AmountSideGroup},
            New VelratoImportColumnDefinition("Side", "الطرف", SilaImportColumnType.Text, False, "مدين/دائن", "Side") With {.Width = 80, .OptionalGroup = AmountSideGroup}}
        ' Serial-number headers are registered as an ignored column, added after all the data
        ' columns.
        columns.Add(VelratoImportColumnDefinition.IgnoredColumn("RowSerial", "ت.م", "م", "#", "Seq"))
        Return columns
    End Function

    ''' <summary>
    ''' Null is rejected here, before CaptureSettings or BuildColumns can dereference the argument.
    ''' </summary>
    Public Sub New(settings As VelratoQaidImportSettings)
        If settings Is Nothing Then Throw New ArgumentNullException("settings")
        ' Capture only immutable values used by validation and save.
        _settings = CaptureSettings(settings)
        ' Headings follow SubLedgerEnabled as it stands at construction. Changing the caller's
        ' settings object later does not rename columns.
        _columns = BuildColumns(settings.SubLedgerEnabled)
    End Sub

    Public Overrides ReadOnly Property Key As String
        Get
            Return "QaidLines"
        End Get
    End Property

    Public Overrides ReadOnly Property Title As String
        Get
            Return "القيود"
        End Get
    End Property

    Public Overrides ReadOnly Property Columns As IList(Of VelratoImportColumnDefinition)
        Get
            Return _columns
        End Get
    End Property

    ''' <summary>
    ''' Guesses column roles from cell contents with the shared sniffer. The Roles object tells it
    ''' which of this profile's field keys stand for account, debit, credit, amount, date and free
    ''' text (Note).
    ''' </summary>
    Public Overrides Function SniffColumns(cells As IList(Of String())) As IDictionary(Of Integer, String)
        Return SilaImportColumnSniffer.Sniff(cells, New SilaImportColumnSniffer.Roles With {
            .AccountField = "Account", .DebitField = "Debit", .CreditField = "Credit", .AmountField = "Amount", .DateField = "EntryDate", .TextField = "Note"})
    End Function

    ''' <summary>When a single amount column and a side column are used,
    ''' the side decides the effective side.</summary>
    Friend Shared Function SidedAmounts(row As SilaImportRow, ByRef debit As Decimal, ByRef credit As Decimal) As Boolean
        ' Debit and Credit start from their own columns, with a missing cell counting as 0. A
        ' present Amount is then added on top. A Side naming credit or debit (Arabic word, short
        ' form or English, compared after TolerantKey) adds the absolute amount to that side. A
        ' blank Side lets the sign decide. For example, Amount -200 with no Side gives credit 200.
        ' Any other Side returns False, leaving debit and credit partly filled.
        debit = row.GetDecimal("Debit", 0D)
        credit = row.GetDecimal("Credit", 0D)
        If row.HasValue("Amount") Then
            Dim amount = row.GetDecimal("Amount", 0D)
            Select Case SilaImportTextNormalizer.TolerantKey(row.GetText("Side"))
                ' Some labels pass through TolerantKey while the others are raw literals. Each is
                ' compared as written against the normalized key of the Side text.
                Case SilaImportTextNormalizer.TolerantKey("دائن"), "د", "له", "cr", "credit"
                    credit += Math.Abs(amount)
                Case SilaImportTextNormalizer.TolerantKey("مدين"), "م", "منه", "dr", "debit"
                    debit += Math.Abs(amount)
                Case ""
                    If amount < 0 Then credit += -amount Else debit += amount
                Case Else
                    Return False
            End Select
        End If
        ' A lone negative side moves to the other side. For example, Debit -50 with Credit empty
        ' becomes debit 0 and credit 50. When both sides hold values, nothing moves, and
        ' ValidateRow judges the pair as is.
        If debit < 0 AndAlso credit = 0 Then
            credit = -debit
            debit = 0
        ElseIf credit < 0 AndAlso debit = 0 Then
            debit = -credit
            credit = 0
        End If
        Return True
    End Function

    ''' <summary>
    ''' The base checks run first. Every rule below adds its own error rather than stopping, so one
    ''' row can show several messages at once.
    ''' </summary>
    Public Overrides Sub ValidateRow(row As SilaImportRow, context As VelratoImportHostContext)
        MyBase.ValidateRow(row, context)
        If Not row.HasValue("Account") AndAlso Not row.HasValue("AccountName") Then
            row.AddError("Account", "حدد الحساب برقمه أو اسمه.")
        End If
        Dim debit As Decimal = 0D, credit As Decimal = 0D
        ' The Side error is the only amount error reported when the side is unreadable. The
        ' remaining amount checks need a valid split.
        If Not SidedAmounts(row, debit, credit) Then
            row.AddError("Side", "الطرف: مدين أو دائن.")
        ElseIf (debit > 0D) = (credit > 0D) Then
            row.AddError(If(row.HasValue("Amount"), "Amount", "Debit"), "اكتب المبلغ في المدين أو الدائن، لا في الاثنين ولا فارغًا.")
        ElseIf debit < 0D OrElse credit < 0D Then
            row.AddError("Debit", "المبلغ لا يكون سالبًا في الجانبين.")
        End If
        ' Only an explicit zero or negative rate is rejected. A blank rate is allowed and is
        ' filled later by ResolveReferences.
        If row.HasValue("CurrSarf") AndAlso row.GetDecimal("CurrSarf", 0D) <= 0D Then
            row.AddError("CurrSarf", "سعر الصرف أكبر من صفر.")
        End If
        ' A note can come from the line, from the entry note, or from the cleaned header note in
        ' the settings. This is the same order LineNote uses at save time.
        If Not row.HasValue("Note") AndAlso Not row.HasValue("EntryNote") AndAlso SilaImportTextNormalizer.Clean(_settings.HeaderNote) = "" Then
            row.AddError("Note", "اكتب البيان.")
        End If
        If row.HasValue("ProjectItem") AndAlso Not row.HasValue("Project") Then
            row.AddError("ProjectItem", "حدد المشروع قبل البند.")
        End If
    End Sub

    ''' <summary>
    ''' Rows whose normalized EntryRef matches form one entry. Rows whose key comes out empty form a
    ''' single unnamed entry. CheckGroups and Save both group with this function, so the grouping is
    ''' the same in both.
    ''' </summary>
    Private Shared Function GroupKey(row As SilaImportRow) As String
        Return SilaImportTextNormalizer.KeyOf(row.GetText("EntryRef"))
    End Function

    ''' <summary>
    ''' Opens one connection and loads the account lookup and the reference tables once for all
    ''' rows. Each row without errors gets account resolution, reference resolution and journal-line
    ''' validation. Balance checks run after the loop over all rows. The NewValues list built here
    ''' becomes the set of allowed account creations in Save.
    ''' </summary>
    Public Overrides Function ResolveLookups(rows As IList(Of SilaImportRow), context As VelratoImportHostContext) As SilaImportLookupPreview
        Dim preview As New SilaImportLookupPreview()
        Using connection As New SqlConnection(context.ConnectionString)
            connection.Open()
            ' Nothing is passed as the transaction, so these reads run outside any transaction.
            ' Save repeats the account resolution inside its own transaction.
            Dim transaction As SqlTransaction = Nothing
            Dim lookup = VelratoImportAccountLookup.Load(connection, transaction)
            Dim references As New VelratoImportDocumentReferences(connection, transaction)
            ' Caches the ParentProblem query per parent TreeID for this pass, so many rows under
            ' one parent trigger a single database check.
            Dim parentProblems As New Dictionary(Of Long, String)()
            ' Ordinal keys mean that rows proposing the same account (same parent, same typed
            ' name) share one preview entry listing all their row numbers.
            Dim pending As New Dictionary(Of String, SilaImportNewValue)(StringComparer.Ordinal)
            For Each row In rows
                ' Rows that failed ValidateRow skip all lookups and never receive BaseDebit or
                ' BaseCredit. CheckGroups still sees them, though, and counts them as 0.
                If row.HasErrors Then Continue For
                Dim proposal = ResolveAccount(row, lookup, connection, transaction, context, parentProblems)
                If proposal IsNot Nothing Then
                    Dim group As SilaImportNewValue = Nothing
                    If Not pending.TryGetValue(proposal.Key, group) Then
                        Dim parent = lookup.ById(proposal.ParentID)
                        group = New SilaImportNewValue()
                        group.Kind = SilaImportNewValueKind.Account
                        group.Key = proposal.Key
                        ' The display text is the kept number and a dash (when there is one), then
                        ' the name, then the parent's display text in parentheses.
                        group.DisplayText = If(proposal.TypedNumber <> "", proposal.TypedNumber & " - ", "") & proposal.Name & "  (تحت: " & parent.Display & ")"
                        ' Reads the suggestion ResolveAccount may have just stored, so a near
                        ' match is shown next to the proposed new account.
                        group.SimilarHint = If(row.Suggestions.ContainsKey("Account"), "مشابه: " & row.Suggestions("Account"), "")
                        pending.Add(proposal.Key, group)
                        preview.NewValues.Add(group)
                    End If
                    If Not group.RowNumbers.Contains(row.RowNo) Then group.RowNumbers.Add(row.RowNo)
                End If
                ' Runs even when ResolveAccount added an error, so reference problems are reported
                ' together with account problems. ValidateAsJournalLine then stops on those
                ' errors.
                ResolveReferences(row, references)
                ValidateAsJournalLine(row, lookup)
            Next
            ' Must come after the loop, because group sums need BaseDebit and BaseCredit from
            ' every row.
            CheckGroups(rows)
        End Using
        Return preview
    End Function

    Private Function ResolveAccount(row As SilaImportRow, lookup As VelratoImportAccountLookup,
                                    connection As SqlConnection, transaction As SqlTransaction,
                                    context As VelratoImportHostContext,
                                    parentProblems As Dictionary(Of Long, String)) As VelratoImportAccountProposal
        ' Errors and suggestions go to the Account column when a number was typed, otherwise to
        ' the AccountName column.
        Dim accountField = If(row.HasValue("Account"), "Account", "AccountName")
        Dim scope As VelratoImportAccountInfo = Nothing
        If row.HasValue("ParentAccount") Then
            ' The parent is resolved by its text alone, with no scope (0). An unknown parent ends
            ' resolution for the row, and no account match is attempted.
            Dim parent = lookup.Resolve(row.GetText("ParentAccount"), "", 0L)
            If parent.Account Is Nothing Then
                row.AddError("ParentAccount", If(parent.ErrorMessage <> "", parent.ErrorMessage,
                                                 If(_settings.SubLedgerEnabled, "الحساب الإجمالي غير موجود.", "الحساب الرئيسي غير موجود.")))
                If parent.Suggestion <> "" Then row.AddSuggestion("ParentAccount", parent.Suggestion)
                Return Nothing
            End If
            scope = parent.Account
        End If
        ' A found parent's TreeID narrows the match, and 0 means no scope.
        Dim resolution = lookup.Resolve(row.GetText("Account"), row.GetText("AccountName"), If(scope Is Nothing, 0L, scope.TreeID))
        If resolution.Suggestion <> "" Then row.AddSuggestion(accountField, resolution.Suggestion)
        ' An account that exists but lies outside the given parent only gets a warning. The row
        ' still resolves to that account.
        If resolution.Account IsNot Nothing AndAlso scope IsNot Nothing AndAlso Not lookup.IsUnder(resolution.Account, scope.TreeID) Then
            row.AddWarning(accountField, "الحساب «" & resolution.Account.Display & "» ليس تحت «" & scope.Display & "».")
        End If
        If resolution.Account IsNot Nothing Then
            ' Only leaf accounts can carry lines. For a parent account, the first leaf among its
            ' children is offered as a suggestion and the row fails.
            If Not resolution.Account.IsLeaf Then
                Dim leaf = lookup.ChildrenOf(resolution.Account.TreeID).Where(Function(a) a.IsLeaf) _
                                 .Select(Function(a) a.Display).FirstOrDefault()
                row.AddError(accountField, "«" & resolution.Account.Display & "» حساب رئيسي؛ اختر حسابًا تحليليًا تحته.")
                If leaf IsNot Nothing Then row.AddSuggestion(accountField, leaf)
                Return Nothing
            End If
            If resolution.Tolerant Then row.AddWarning(accountField, "طُبّق تطابق متسامح: " & resolution.Account.Display)
            If resolution.Account.Hidden Then row.AddWarning(accountField, "الحساب مخفي في الدليل: " & resolution.Account.Display)
            ' An existing leaf account ends here with TreeID set and no proposal. NewAccount stays
            ' unset, so Save uses this TreeID directly.
            row.ResolvedIds("TreeID") = resolution.Account.TreeID
            Return Nothing
        End If
        ' Creating an account needs a typed name, so a bare unknown number is an error rather than
        ' a proposal.
        If resolution.ErrorMessage <> "" OrElse resolution.TypedName = "" Then
            row.AddError(accountField, If(resolution.ErrorMessage <> "", resolution.ErrorMessage, "رقم الحساب غير موجود؛ اكتب اسمه في «اسم الحساب» ليُقترح إنشاؤه."))
            Return Nothing
        End If
        ' New-account parent: an explicit parent column wins, otherwise
        ' the parent is inferred from the typed number.
        If Not _settings.CanCreateAccounts Then
            ' With creation disabled in the settings, every unmatched account is a plain error,
            ' whatever the parent or permission.
            row.AddError(accountField, "الحساب «" & resolution.TypedName & "» غير موجود في الدليل.")
            Return Nothing
        End If
        ' An explicit parent column wins. Otherwise the parent is inferred from the typed number.
        ' With neither, there is no place to create the account.
        Dim parentNode = scope
        If parentNode Is Nothing AndAlso resolution.TypedNumber <> "" Then
            parentNode = lookup.InferParent(resolution.TypedNumber)
        End If
        If parentNode Is Nothing Then
            row.AddError(accountField, "الحساب «" & resolution.TypedName & "» غير موجود. لإنشائه اكتب «" &
                         If(_settings.SubLedgerEnabled, "الحساب الإجمالي", "الحساب الرئيسي") & "» أو رقمًا يبدأ برقم حسابه الرئيسي.")
            Return Nothing
        End If
        Dim parentProblem As String = Nothing
        ' Looks up the cache before querying. An empty cached string means the parent has no
        ' problem.
        If Not parentProblems.TryGetValue(parentNode.TreeID, parentProblem) Then
            parentProblem = VelratoImportAccountLookup.ParentProblem(connection, transaction, parentNode.TreeID)
            parentProblems.Add(parentNode.TreeID, parentProblem)
        End If
        If parentProblem <> "" Then
            ' The parent problem is attached to the ParentAccount column when the user gave one,
            ' since that is the cell to change.
            row.AddError(If(row.HasValue("ParentAccount"), "ParentAccount", accountField), parentProblem & " (" & parentNode.Display & ")")
            Return Nothing
        End If
        If Not VelratoImportAccountLookup.CanCreate(lookup.PermissionFor(parentNode.TreeID, context), context) Then
            row.AddError(accountField, "لا تملك صلاحية إضافة حساب تحت «" & parentNode.Display & "».")
            Return Nothing
        End If
        ' The typed number is kept only when CanKeepNumber accepts it under this parent. Otherwise
        ' it becomes empty, and the warning below says the number will be computed.
        Dim useNumber = If(resolution.TypedNumber <> "" AndAlso lookup.CanKeepNumber(resolution.TypedNumber, parentNode), resolution.TypedNumber, "")
        ' NewAccount = 1 together with ParentID marks the row for creation. ValidateAsJournalLine
        ' validates against the parent, and Save re-resolves the row and swaps in the created id.
        row.ResolvedIds("NewAccount") = 1L
        row.ResolvedIds("ParentID") = parentNode.TreeID
        row.AddWarning(accountField, "حساب جديد سيُنشأ: " & If(useNumber <> "", useNumber & " - ", "") & resolution.TypedName &
                       " تحت «" & parentNode.Display & "»" &
                       If(resolution.TypedNumber <> "" AndAlso useNumber = "", " (الرقم المكتوب لا يصلح تحته فسيُحسب تلقائيًا)", ""))
        ' The key comes from the parent TreeID and the typed name. Save looks the created id up by
        ' this key and checks it against the preview's keys.
        Return New VelratoImportAccountProposal() With {.Key = VelratoImportAccountLookup.ProposalKey(parentNode.TreeID, resolution.TypedName),
                                                     .Name = resolution.TypedName, .TypedNumber = useNumber, .ParentID = parentNode.TreeID}
    End Function

    Private Sub ResolveReferences(row As SilaImportRow,
                                  refs As VelratoImportDocumentReferences)
        ' The default currency comes from the frozen validation context, and stays 0 when that
        ' context is absent.
        Dim defaultCurrencyID = 0L
        If _settings.ValidationContext IsNot Nothing Then defaultCurrencyID = _settings.ValidationContext.DefaultCurrencyID
        Dim currencyID = defaultCurrencyID
        If row.HasValue("CurrName") Then
            currencyID = SilaImportNewItemSupport.ResolveCurrency(refs.Currencies, row.GetText("CurrName"))
            ' An unknown currency returns early. For that row, the rate, cost center, project and
            ' work order are then left unchecked.
            If currencyID <= 0L Then
                row.AddError("CurrName", "العملة غير معرفة في النظام.")
                Dim suggestion = refs.Suggest(refs.CurrencyNames.Values, row.GetText("CurrName"))
                If suggestion <> "" Then row.AddSuggestion("CurrName", suggestion)
                Return
            End If
        End If
        ' CurrID is stored even when it is the default, so BuildDraft always has a currency id for
        ' rows that get this far.
        row.ResolvedIds("CurrID") = currencyID
        ' Rate order: the typed rate first, then 1 for the default currency, then the rate on the
        ' currency card. For example, no currency and no rate gives the default currency at rate
        ' 1; a foreign currency with no typed rate takes the card rate and gets a warning.
        Dim rate = row.GetDecimal("CurrSarf", 0D)
        If rate <= 0D Then
            If currencyID = defaultCurrencyID Then
                ' Importing in base currency: the rate is 1 by construction and
                ' never asked of the user.
                rate = 1D
            Else
                refs.CurrencyRates.TryGetValue(currencyID, rate)
                If rate > 0D Then row.AddWarning("CurrSarf", "سعر الصرف من بطاقة العملة: " & rate.ToString("0.####", Globalization.CultureInfo.InvariantCulture))
            End If
        End If
        ' Reached with no usable rate only for a non-default currency whose card gave none.
        If rate <= 0D Then
            row.AddError("CurrSarf", "اكتب سعر الصرف لهذه العملة.")
        Else
            ' BuildDraft reads this value. A row with a rate error never stores it.
            row.Parsed("EffectiveRate") = rate
        End If
        ' The default cost center applies only when the column is blank. An unknown typed cost
        ' center is an error and leaves TreeCostID unset; it does not fall back to the default.
        Dim costCenter = _settings.DefaultCostCenterID
        If row.HasValue("CostCenter") Then
            costCenter = refs.CostCenter(row.GetText("CostCenter"))
            If costCenter <= 0L Then
                row.AddError("CostCenter", "مركز التكلفة غير موجود.")
                Dim suggestion = refs.Suggest(refs.CostCenters.Select(Function(c) c.Item2), row.GetText("CostCenter"))
                If suggestion <> "" Then row.AddSuggestion("CostCenter", suggestion)
            End If
        End If
        If costCenter > 0L Then row.ResolvedIds("TreeCostID") = costCenter
        ' The project item is looked up within the found project only. With an unknown project,
        ' the item is not checked at all.
        If row.HasValue("Project") Then
            Dim projectID = refs.Project(row.GetText("Project"))
            If projectID <= 0L Then
                row.AddError("Project", "المشروع غير موجود.")
                Dim suggestion = refs.Suggest(refs.Projects.Select(Function(p) p.Item2), row.GetText("Project"))
                If suggestion <> "" Then row.AddSuggestion("Project", suggestion)
            Else
                row.ResolvedIds("ProjectID") = projectID
                If row.HasValue("ProjectItem") Then
                    Dim itemID = refs.ProjectItem(projectID, row.GetText("ProjectItem"))
                    If itemID <= 0L Then
                        row.AddError("ProjectItem", "البند غير موجود في هذا المشروع.")
                    Else
                        row.ResolvedIds("ProjectItemID") = itemID
                    End If
                End If
            End If
        End If
        ' A work order must exist and must not be suspended. Only then is its id stored, under
        ' GarmetraAmalID.
        If row.HasValue("WorkOrder") Then
            Dim suspended As Boolean
            Dim workOrderID = refs.WorkOrder(row.GetText("WorkOrder"), suspended)
            If workOrderID <= 0L Then
                row.AddError("WorkOrder", "أمر العمل غير موجود.")
            ElseIf suspended Then
                row.AddError("WorkOrder", "أمر العمل موقوف.")
            Else
                row.ResolvedIds("GarmetraAmalID") = workOrderID
            End If
        End If
    End Sub

    ''' <summary>
    ''' Precedence is the line's Note, then EntryNote, then the cleaned header note. ValidateRow has
    ''' already required at least one of them.
    ''' </summary>
    Private Function LineNote(row As SilaImportRow) As String
        Dim note = row.GetText("Note")
        If note = "" Then note = row.GetText("EntryNote")
        If note = "" Then note = SilaImportTextNormalizer.Clean(_settings.HeaderNote)
        Return note
    End Function

    ''' <summary>
    ''' Recomputes the sides with SidedAmounts and ignores its result, since rows reaching here
    ''' passed ValidateRow. The rate falls back to 1 when no EffectiveRate was stored.
    ''' </summary>
    Private Function BuildDraft(row As SilaImportRow, treeID As Long) As VelratoQaidLineDraft
        Dim debit As Decimal, credit As Decimal
        SidedAmounts(row, debit, credit)
        Dim rate = 1D
        Dim rateValue As Object = Nothing
        If row.Parsed.TryGetValue("EffectiveRate", rateValue) AndAlso TypeOf rateValue Is Decimal Then rate = CDec(rateValue)
        ' Debit goes to Currma and credit to Currda. The ids come from ResolvedIds as filled by
        ' ResolveAccount and ResolveReferences, and treeID is supplied by the caller.
        Return New VelratoQaidLineDraft() With {
            .TreeID = treeID, .Currma = debit, .Currda = credit,
            .CurrID = row.GetResolvedId("CurrID"), .CurrSarf = rate,
            .TreeCostID = row.GetResolvedId("TreeCostID"),
            .ProjectID = row.GetResolvedId("ProjectID"), .ProjectItemID = row.GetResolvedId("ProjectItemID"),
            .GarmetraAmalID = row.GetResolvedId("GarmetraAmalID"), .Note = LineNote(row), .DocumentWait = 1}
    End Function

    Private Sub ValidateAsJournalLine(row As SilaImportRow, lookup As VelratoImportAccountLookup)
        ' Rows that already have errors get no BaseDebit or BaseCredit, so CheckGroups and Save
        ' count them as 0.
        If row.HasErrors Then Return
        ' The TreeID the draft will carry at save time: a proposed account is
        ' created in the save transaction, so the parent stands in for it.
        Dim treeID = If(row.GetResolvedId("NewAccount") = 1L, row.GetResolvedId("ParentID"), row.GetResolvedId("TreeID"))
        Dim draft = BuildDraft(row, treeID)
        ' Normalize runs before Validate, and both use the frozen validation context. The same
        ' draft shape is built again in Save, so rules enforced here match what the commit will
        ' see.
        VelratoQaidLineValidator.Normalize(draft, _settings.ValidationContext)
        Dim validation = VelratoQaidLineValidator.Validate(draft, _settings.ValidationContext)
        If validation.State <> SilaQaidLineValidationState.Valid Then
            ' The validator's focus field is mapped to a sheet column and its error code to Arabic
            ' text. An unmapped focus yields "", which gives a row-level error.
            row.AddError(FieldFor(validation.FocusField), ArabicFor(validation.ErrorCode, validation.ErrorMessage))
        End If
        ' Stored after Normalize has changed the draft. CheckGroups and Save sum these values for
        ' the balance checks.
        row.Parsed("BaseDebit") = draft.ma
        row.Parsed("BaseCredit") = draft.da
    End Sub

    ''' <summary>
    ''' Maps the validator's focus names to this profile's column keys. Every amount field points at
    ''' Debit, and null or unknown names give "".
    ''' </summary>
    Friend Shared Function FieldFor(focusField As String) As String
        Select Case If(focusField, "")
            Case "ma", "da", "Currma", "Currda" : Return "Debit"
            Case "TreeName" : Return "Account"
            Case "CurrName" : Return "CurrName"
            Case "CurrSarf" : Return "CurrSarf"
            Case "TreeCostName" : Return "CostCenter"
            Case "ProjectName" : Return "Project"
            Case "GarmetraAmalName" : Return "WorkOrder"
            Case "Note" : Return "Note"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Known codes get fixed Arabic text, and REFERENCE appends the message. Any other code returns
    ''' the message itself, or a generic text naming the code when the message is blank. The
    ''' function serves validator, allocator and batch errors alike.
    ''' </summary>
    Friend Shared Function ArabicFor(code As String, message As String) As String
        Select Case If(code, "")
            Case "AMOUNT_SIDE" : Return "اكتب المبلغ في المدين أو الدائن، لا في الاثنين."
            Case "ACCOUNT" : Return "حدد الحساب."
            Case "CURRENCY" : Return "حدد العملة."
            Case "EXCHANGE_RATE" : Return "اكتب سعر الصرف."
            Case "COST_CENTER" : Return "مركز التكلفة مطلوب في هذه الشركة."
            Case "PROJECT" : Return "هذا الحساب من الإيرادات أو المصروفات ويلزمه مشروع."
            Case "NOTE" : Return "اكتب البيان."
            Case "READ_ONLY" : Return "القيد للقراءة فقط."
            Case "REFERENCE" : Return "مرجع غير موجود: " & message
            Case "HEADER_NOT_EDITABLE" : Return "القيد المفتوح مرحّل أو مقفل؛ أضف قيودًا جديدة."
            Case "QAID_NOTE" : Return "اكتب بيان القيد."
            Case "NUMBER_TABLE" : Return "جدول ترقيم القيود غير صالح لهذا الدفتر."
            Case "SEQUENCE_SETUP_REQUIRED", "SEQUENCE_SETUP_RESOURCE"
                Return "ترقيم القيود يحتاج تجهيزًا من مدير قاعدة البيانات (افتح القيد من الشاشة مرة بحساب المدير)."
            Case Else : Return If(String.IsNullOrWhiteSpace(message), "تعذر حفظ سطر القيد (" & code & ").", message)
        End Select
    End Function

    ''' <summary>
    ''' Blank rows are left out of grouping. In append mode, more than one group fails every row
    ''' (blank rows included) and the balance check is skipped. Otherwise each entry must balance
    ''' after rounding to three decimals. For example, 100.0004 against 100 passes, while 100.001
    ''' against 100 fails every line of that entry.
    ''' </summary>
    Private Sub CheckGroups(rows As IList(Of SilaImportRow))
        Dim groups = rows.Where(Function(r) Not r.IsBlank()).GroupBy(AddressOf GroupKey).ToList()
        If _settings.AppendToQaidID > 0L Then
            If groups.Count > 1 Then
                For Each row In rows
                    row.AddError("EntryRef", "الإلحاق بالقيد المفتوح يقبل قيدًا واحدًا؛ احذف عمود «رقم القيد» أو أغلق القيد المفتوح لإنشاء قيود جديدة.")
                Next
            End If
            Return
        End If
        For Each group In groups
            Dim debit = 0D, credit = 0D
            For Each line In group
                debit += ParsedDecimal(line, "BaseDebit")
                credit += ParsedDecimal(line, "BaseCredit")
            Next
            If Math.Round(debit - credit, 3) <> 0D Then
                Dim label = If(group.Key = "", "القيد", "القيد «" & group.First().GetText("EntryRef") & "»")
                For Each line In group
                    ' The error goes on EntryRef when the row has one, otherwise at row level.
                    line.AddError(If(line.HasValue("EntryRef"), "EntryRef", ""),
                                  label & " غير متوازن: مدين " & debit.ToString("#,##0.000", Globalization.CultureInfo.InvariantCulture) &
                                  " / دائن " & credit.ToString("#,##0.000", Globalization.CultureInfo.InvariantCulture) &
                                  " (الفرق " & (debit - credit).ToString("#,##0.000", Globalization.CultureInfo.InvariantCulture) & ").")
                Next
            End If
            ' Dates are compared by calendar day only. A mismatch is only a warning, because Save
            ' uses the first non-empty date in the group.
            If group.Select(Function(r) r.GetDate("EntryDate")).Where(Function(d) d.HasValue) _
                    .Select(Function(d) d.Value.Date).Distinct().ToList().Count > 1 Then
                For Each other In group
                    other.AddWarning("EntryDate", "تواريخ مختلفة في القيد نفسه؛ يُعتمد أول تاريخ.")
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Missing or non-Decimal values count as 0. This is why rows with errors add nothing to group
    ''' sums.
    ''' </summary>
    Private Shared Function ParsedDecimal(row As SilaImportRow, key As String) As Decimal
        Dim value As Object = Nothing
        If row.Parsed.TryGetValue(key, value) AndAlso TypeOf value Is Decimal Then Return CDec(value)
        Return 0D
    End Function

    ''' <summary>
    ''' The gate is taken on the calling thread, so a second call is refused at once as an
    ''' already-completed task. The worker's Finally releases only the in-progress flag; the
    ''' reconcile flag stays set.
    ''' </summary>
    Public Overrides Function SaveAsync(request As SilaImportSaveRequest) As Task(Of SilaImportSaveResult)
        Dim refused As SilaImportSaveResult = Nothing
        If Not TryEnterNativeSave(refused) Then Return Task.FromResult(refused)
        ' UI permission thread affinity does not survive the worker jump.
        ' Capture the prepared immutable authority token and replay it there.
        Dim commandFrame = SilaQaidDocumentCommandService.CurrentAuthority.TryCapture()
        Return Task.Run(Function()
                            Try
                                Return Save(request, commandFrame)
                            Finally
                                ExitNativeSave()
                            End Try
                        End Function)
    End Function

    ''' <summary>
    ''' The reconcile state is checked before the in-progress state. So after an uncertain commit,
    ''' saves are refused even once the worker has finished.
    ''' </summary>
    Private Function TryEnterNativeSave(ByRef refused As SilaImportSaveResult) As Boolean
        refused = Nothing
        SyncLock _nativeSaveGate
            If _nativeSaveNeedsReconcile Then
                refused = SilaImportSaveResult.Fail(If(_nativeSaveKnownCommitted,
                    "تم الحفظ لكن تعذر إكمال تحديث العرض. لا تُعد الاستيراد؛ أعد فتح القيود للتحقق.",
                    "لم يصل تأكيد الحفظ وقد تكون العملية اكتملت. احتفظ بالورقة ولا تُعد الاستيراد قبل التحقق."))
                Return False
            End If
            If _nativeSaveInProgress Then
                refused = SilaImportSaveResult.Fail("الاستيراد نفسه قيد الحفظ؛ انتظر نتيجته.")
                Return False
            End If
            _nativeSaveInProgress = True
            Return True
        End SyncLock
    End Function

    Private Sub ExitNativeSave()
        SyncLock _nativeSaveGate
            _nativeSaveInProgress = False
        End SyncLock
    End Sub

    ''' <summary>
    ''' Records that a commit was reached and why the save was not fully clean. TryEnterNativeSave
    ''' reads both fields on every later call.
    ''' </summary>
    Private Sub RememberCommitPublicationFailure(knownCommitted As Boolean)
        SyncLock _nativeSaveGate
            _nativeSaveNeedsReconcile = True
            _nativeSaveKnownCommitted = knownCommitted
        End SyncLock
    End Sub

    ''' <summary>Freezes validation/save rules before control handoff to a
    ''' worker thread. The host may keep a Settings object and change it
    ''' after starting a save; native work must not follow that object.</summary>
    Private Shared Function CaptureSettings(source As VelratoQaidImportSettings) As VelratoQaidImportSettings
        ' Copies field by field into fresh objects. A null ValidationContext stays null, and
        ' ResolveReferences then uses 0 as the default currency.
        If source Is Nothing Then Throw New ArgumentNullException("source")
        Dim validation As VelratoQaidLineValidationContext = Nothing
        If source.ValidationContext IsNot Nothing Then
            validation = New VelratoQaidLineValidationContext() With {
                .DefaultCurrencyID = source.ValidationContext.DefaultCurrencyID,
                .DefaultCurrencyName = source.ValidationContext.DefaultCurrencyName,
                .RequireCostCenter = source.ValidationContext.RequireCostCenter,
                .CanEdit = source.ValidationContext.CanEdit,
                .ProjectRequiredFor = source.ValidationContext.ProjectRequiredFor}
        End If
        Return New VelratoQaidImportSettings() With {
            .DocumentType = source.DocumentType,
            .NumberTableName = source.NumberTableName,
            .DefaultDate = source.DefaultDate,
            .HeaderNote = source.HeaderNote,
            .ValidationContext = validation,
            .ShiftID = source.ShiftID,
            .BranchID = source.BranchID,
            .IsQaidFirst = source.IsQaidFirst,
            .IsQaidLast = source.IsQaidLast,
            .DefaultCostCenterID = source.DefaultCostCenterID,
            .AppendToQaidID = source.AppendToQaidID,
            .AppendDocumentID = source.AppendDocumentID,
            .CanCreateAccounts = source.CanCreateAccounts,
            .SubLedgerEnabled = source.SubLedgerEnabled}
    End Function

    ''' <summary>
    ''' A creatable account type needs both the account-type rule and the legacy field permission to
    ''' pass.
    ''' </summary>
    Private Shared Function NativeAccountTypeAllowed(permission As String) As Boolean
        Return FrmSearchTree.CanCreateAccountType(permission) AndAlso
               SilaPermissionEvaluator.CanExecuteLegacyField(permission, False)
    End Function

    ''' <summary>
    ''' Returns Nothing when the request's save user differs from the actor captured with the
    ''' authority frame, which stops the save if the user changed. The copy replaces the
    ''' account-type check and roots with this profile's own.
    ''' </summary>
    Private Shared Function CaptureNativeImportContext(
        source As VelratoImportHostContext,
        actor As Long) As VelratoImportHostContext
        If source Is Nothing OrElse source.SaveUser <> actor Then Return Nothing
        Return New VelratoImportHostContext() With {
            .ConnectionString = source.ConnectionString,
            .SaveUser = actor,
            .TreeNumberingMode = source.TreeNumberingMode,
            .SysCurrID = source.SysCurrID,
            .PreferredDateFormat = source.PreferredDateFormat,
            .CanCreateAccounts = source.CanCreateAccounts,
            .CanCreateAccountType = New Func(Of String, Boolean)(AddressOf NativeAccountTypeAllowed),
            .AccountTypeRoots = FrmQaidMaly.SmartImportAccountTypeRoots()}
    End Function

    ''' <summary>
    ''' Phases run in order: preconditions, a balance recheck, a boundary check, allocator setup,
    ''' the serializable transaction (recheck, account creation, one batch per group, final
    ''' rechecks), commit, then cache clearing. Any failure before commit rolls everything back.
    ''' </summary>
    Private Function Save(request As SilaImportSaveRequest, frame As SilaQaidDocumentCommandService.CurrentAuthority) As SilaImportSaveResult
        ' A missing preview confirmation stops the save before anything else is read.
        Dim refused = SilaImportProfile.RequirePreviewConfirmation(request)
        If refused IsNot Nothing Then Return refused
        If frame Is Nothing Then
            Return SilaImportSaveResult.Fail("تعذر تثبيت هوية وصلاحية مستخدم الاستيراد الحالي؛ لم يبدأ الحفظ.")
        End If
        Dim context = CaptureNativeImportContext(request.Context, frame.Actor)
        If context Is Nothing Then
            Return SilaImportSaveResult.Fail("تغير مستخدم الاستيراد. أعد فتح المعاينة؛ لم يبدأ الحفظ.")
        End If
        ' Cleared before any work, so only a committed save leaves a non-zero id.
        LastQaidID = 0L
        Dim committed = False
        Dim publicationCommitted = False
        Dim resultQaidId = 0L
        Dim committedCommands As New List(Of VelratoJournalCommandRecordContext)()
        Dim committedResults As New List(Of SilaQaidBatchCommitResult)()
        ' Only Valid and Warning rows are saved, so a row dropped here can unbalance its entry.
        ' The balance check below is repeated for that reason.
        Dim rows = request.Rows.Where(Function(r) r.Status = SilaImportRowStatus.Valid OrElse r.Status = SilaImportRowStatus.Warning).ToList()
        If rows.Count = 0 Then Return SilaImportSaveResult.Fail("لا توجد أسطر صالحة للحفظ.")
        Dim groups = rows.GroupBy(AddressOf GroupKey).ToList()
        If _settings.AppendToQaidID > 0L AndAlso groups.Count > 1 Then
            Return SilaImportSaveResult.Fail("الإلحاق بالقيد المفتوح يقبل قيدًا واحدًا.")
        End If
        ' Balance is rechecked on the surviving rows only. For example, lines of 100 Dr, 60 Cr and
        ' 40 Cr where the 40 Cr row is dropped leave 100 against 60, and the whole save fails with
        ' nothing stored.
        If _settings.AppendToQaidID <= 0L Then
            For Each group In groups
                Dim debit = group.Sum(Function(r) ParsedDecimal(r, "BaseDebit"))
                Dim credit = group.Sum(Function(r) ParsedDecimal(r, "BaseCredit"))
                If Math.Round(debit - credit, 3) <> 0D Then
                    Return SilaImportSaveResult.Fail("القيد " & If(group.Key = "", "", "«" & group.First().GetText("EntryRef") & "» ") & "غير متوازن بعد استبعاد الأسطر الخاطئة؛ لم يُحفظ أي قيد.")
                End If
            Next
        End If
        ' Only accounts shown in the preview may be created. A re-resolved proposal whose key is
        ' not in this set aborts the save.
        Dim allowedCreates As New HashSet(Of String)(request.Preview.NewValues.Select(Function(v) v.Key), StringComparer.Ordinal)
        Dim committer As New SilaQaidFirstLineCommitService(context.ConnectionString)
        Dim result As New SilaImportSaveResult()
        ' Tracks the row to blame in messages: the current new-account row first, then the first
        ' row of each group, then the batch's failing line.
        Dim failedRow As SilaImportRow = Nothing
        Try
            Using connection As New SqlConnection(context.ConnectionString)
                connection.Open()
                Dim initialStored As VelratoJournalCommandRecordContext = Nothing
                Dim rechecked As VelratoJournalCommandRecordContext = Nothing

                ' First boundary check, outside the transaction. Its stored snapshot,
                ' initialStored, is the baseline for the rechecks inside the transaction.
                Dim boundaryCode = frame.ValidateImportBoundary(
                    connection, Nothing, _settings.DocumentType, context.SaveUser,
                    _settings.AppendToQaidID, _settings.AppendDocumentID, Nothing, initialStored)
                If boundaryCode <> "" Then
                    Return SilaImportSaveResult.Fail("تغيرت صلاحية الاستيراد أو الدفتر أو حالة القيد؛ لم يبدأ الحفظ. [" & boundaryCode & "]")
                End If

                ' The number allocator is needed only for new entries, and it is prepared before
                ' the transaction opens.
                If _settings.AppendToQaidID <= 0L Then
                    Dim allocatorCode = committer.EnsureAllocator(connection)
                    If allocatorCode <> "" Then Return SilaImportSaveResult.Fail(ArabicFor(allocatorCode, ""))
                End If

                ' All account creation and every entry share this one serializable transaction, so
                ' a failure anywhere leaves neither accounts nor entries behind.
                Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                    Try
                        ' Repeats the boundary check inside the transaction against the earlier
                        ' snapshot and outputs rechecked, which the final checks reuse.
                        boundaryCode = frame.ValidateImportBoundary(
                            connection, transaction, _settings.DocumentType, context.SaveUser,
                            _settings.AppendToQaidID, _settings.AppendDocumentID, initialStored, rechecked)
                        If boundaryCode <> "" Then
                            Return SilaImportSaveResult.Fail("تغيرت صلاحية الاستيراد أو حالة القيد؛ لم يُحفظ شيء. [" & boundaryCode & "]")
                        End If

                        ' Account resolution is repeated on a clone with cleared validation, under
                        ' the transaction. The chart of accounts is checked again as it stands
                        ' now, and the row's own messages stay untouched.
                        Dim lookup = VelratoImportAccountLookup.Load(connection, transaction)
                        Dim resolvedProposals As New List(Of VelratoImportAccountProposal)()
                        Dim parentProblems As New Dictionary(Of Long, String)()
                        For Each row In rows.ToList()
                            If row.GetResolvedId("NewAccount") <> 1L Then Continue For
                            failedRow = row
                            Dim reference = row.CloneForWork()
                            reference.ClearValidation()
                            Dim preparedAccount = ResolveAccount(reference, lookup, connection, transaction, context, parentProblems)
                            If preparedAccount Is Nothing OrElse Not allowedCreates.Contains(preparedAccount.Key) Then
                                transaction.Rollback()
                                Return SilaImportSaveResult.Fail("صف " & row.RowNo.ToString(Globalization.CultureInfo.InvariantCulture) & ": تغير الدليل منذ التحقق. أعد التحقق (F5) ثم احفظ.")
                            End If
                            resolvedProposals.Add(preparedAccount)
                            ' The key is stored on the original row, not the clone, because the
                            ' group loop below reads it there to find the created id.
                            row.Parsed("ProposalKey") = preparedAccount.Key
                        Next

                        ' Returns the new account ids keyed by proposal key. New-account rows
                        ' below index into it with their stored ProposalKey.
                        Dim createdIds = VelratoImportAccountLookup.CreateAccounts(connection, transaction, resolvedProposals, context)
                        Dim savedQaids = 0
                        For Each group In groups
                            ' Cancellation is checked once per group. The exception reaches the
                            ' inner Catch, which rolls the transaction back.
                            request.Cancellation.ThrowIfCancellationRequested()
                            Dim groupRows = group.ToList()
                            Dim lines As New List(Of VelratoQaidLineDraft)()
                            For Each row In groupRows
                                Dim treeID = row.GetResolvedId("TreeID")
                                If row.GetResolvedId("NewAccount") = 1L Then treeID = createdIds(CStr(row.Parsed("ProposalKey")))
                                lines.Add(BuildDraft(row, treeID))
                            Next
                            failedRow = groupRows(0)
                            Dim batch As SilaQaidBatchCommitResult
                            If _settings.AppendToQaidID > 0L Then
                                batch = SilaQaidFirstLineCommitService.AppendBatch(_settings.AppendToQaidID,
                                                                                   _settings.AppendDocumentID,
                                                                                   _settings.DocumentType,
                                                                                   lines,
                                                                                   _settings.ValidationContext,
                                                                                   connection,
                                                                                   transaction)
                            Else
                                ' The entry date is the first non-empty EntryDate in the group,
                                ' falling back to the settings' DefaultDate.
                                Dim groupDate = groupRows.Select(Function(r) r.GetDate("EntryDate")) _
                                        .FirstOrDefault(Function(d) d.HasValue)
                                ' Note precedence: the cleaned header note, then the first
                                ' non-empty entry note, then the first row's line note. When the
                                ' group has a reference and no header note, the reference is
                                ' appended, so entry note "Rent" under reference A7 becomes "Rent
                                ' (المرجع: A7)".
                                Dim groupNote = SilaImportTextNormalizer.Clean(_settings.HeaderNote)
                                If groupNote = "" Then groupNote = groupRows.Select(Function(r) r.GetText("EntryNote")) _
                                        .FirstOrDefault(Function(n) n <> "")
                                If String.IsNullOrEmpty(groupNote) Then groupNote = LineNote(groupRows(0))
                                If group.Key <> "" AndAlso _settings.HeaderNote = "" Then groupNote = groupNote & " (المرجع: " & groupRows(0).GetText("EntryRef") & ")"
                                ' DocumentNo is left empty, and the save date and time come from
                                ' the local clock at this moment.
                                batch = SilaQaidFirstLineCommitService.CommitBatch(New SilaQaidFirstLineCommitRequest() With {
                                        .NumberTableName = _settings.NumberTableName,
                                        .DocumentType = _settings.DocumentType,
                                        .DocumentDate = If(groupDate.HasValue, groupDate.Value, _settings.DefaultDate).Date,
                                        .QaidNote = groupNote,
                                        .DocumentNo = "",
                                        .SaveUser = context.SaveUser,
                                        .SaveDate = Date.Today,
                                        .SaveTime = Date.Now.TimeOfDay,
                                        .ShiftID = _settings.ShiftID,
                                        .BranchID = _settings.BranchID,
                                        .IsQaidFirst = _settings.IsQaidFirst,
                                        .IsQaidLast = _settings.IsQaidLast,
                                        .RolloverID = 0L,
                                        .ValidationContext = _settings.ValidationContext},
                                    lines,
                                    connection, transaction)
                            End If
                            ' A failing line index inside the group picks the row to blame.
                            ' Otherwise the first row of the group stays blamed. Returning here
                            ' disposes the transaction after the explicit rollback.
                            If Not batch.Succeeded Then
                                If batch.FailedLineIndex >= 0 AndAlso batch.FailedLineIndex < groupRows.Count Then
                                    failedRow = groupRows(batch.FailedLineIndex)
                                End If
                                transaction.Rollback()
                                Dim failed = SilaImportSaveResult.Fail("صف " & failedRow.RowNo.ToString(Globalization.CultureInfo.InvariantCulture) & ": " & ArabicFor(batch.ErrorCode, batch.ErrorMessage) & " — لم يُحفظ أي قيد ولا حساب.")
                                failed.RowResults.Add(New SilaImportRowResult() With {.ClientKey = failedRow.ClientKey, .Status = SilaImportRowStatus.Failed, .Message = ArabicFor(batch.ErrorCode, batch.ErrorMessage)})
                                Return failed
                            End If
                            committedResults.Add(batch)
                            savedQaids += 1
                            resultQaidId = batch.QaidID
                            ' Only new entries are read back as stored records, and each is
                            ' re-validated before commit. A missing record throws, which rolls
                            ' everything back.
                            If _settings.AppendToQaidID <= 0L Then
                                Dim committedStored = SilaQaidDocumentCommandService.ReadManual(
                                    connection, transaction, batch.QaidID, _settings.DocumentType)
                                If committedStored Is Nothing Then
                                    Throw New InvalidOperationException("تعذر تثبيت هوية القيد المستورد.")
                                End If
                                committedCommands.Add(committedStored)
                            End If
                            For Each row In groupRows
                                result.RowResults.Add(New SilaImportRowResult() With {.ClientKey = row.ClientKey, .Status = SilaImportRowStatus.Saved, .EntityID = batch.QaidID, .Message = If(_settings.AppendToQaidID <= 0L, "القيد " & batch.QaidID.ToString(Globalization.CultureInfo.InvariantCulture) & If(batch.DocumentNo <> "", " (رقم " & batch.DocumentNo & ")", ""), "أُلحق بالقيد " & batch.QaidID.ToString(Globalization.CultureInfo.InvariantCulture))})
                            Next
                        Next

                        ' Last gate before commit: cancellation, the import boundary again, each
                        ' new entry against its stored record and branch scope, every new
                        ' account's parent with a fresh lookup, and every batch's stored lines.
                        ' Any failure throws and rolls back.
                        request.Cancellation.ThrowIfCancellationRequested()
                        boundaryCode = frame.ValidateImportBoundary(
                            connection, transaction, _settings.DocumentType, context.SaveUser,
                            _settings.AppendToQaidID, _settings.AppendDocumentID, initialStored, rechecked)
                        If boundaryCode <> "" Then
                            Throw New InvalidOperationException("تغيرت صلاحية الاستيراد أو حالة القيد قبل الاعتماد. [" & boundaryCode & "]")
                        End If
                        For Each committedStored In committedCommands
                            boundaryCode = frame.ValidateImportBoundary(
                                connection, transaction, _settings.DocumentType, context.SaveUser,
                                0L, 0L, committedStored, rechecked)
                            If boundaryCode <> "" Then
                                Throw New InvalidOperationException("تغير قيد مستورد قبل الاعتماد. [" & boundaryCode & "]")
                            End If
                            If Not frame.AllowsNewStoredManual(
                                    connection, transaction, rechecked, "Create") Then
                                Throw New InvalidOperationException("تغير نطاق فرع القيد المستورد قبل الاعتماد.")
                            End If
                        Next

                        If resolvedProposals.Count > 0 Then
                            Dim finalLookup = VelratoImportAccountLookup.Load(connection, transaction)
                            For Each preparedAccount In resolvedProposals
                                Dim finalParent = finalLookup.ById(preparedAccount.ParentID)
                                If finalParent Is Nothing OrElse
                                   VelratoImportAccountLookup.ParentProblem(
                                       connection, transaction, preparedAccount.ParentID) <> "" OrElse
                                   Not NativeAccountTypeAllowed(
                                       finalLookup.PermissionFor(preparedAccount.ParentID, context)) Then
                                    Throw New InvalidOperationException("تغيرت صلاحية أو أهلية الحساب الرئيسي قبل الاعتماد.")
                                End If
                            Next
                        End If
                        For Each committedBatch In committedResults
                            If Not SilaQaidFirstLineCommitService.VerifySavedBatchWithin(
                                committedBatch, connection, transaction) Then
                                Throw New InvalidOperationException("تغيرت بنود قيد مستورد قبل الاعتماد؛ لم يُحفظ شيء.")
                            End If
                        Next
                        ' Set before Commit so that an exception thrown by Commit itself counts as
                        ' an uncertain outcome. publicationCommitted is set only once Commit has
                        ' returned.
                        committed = True
                        transaction.Commit()
                        publicationCommitted = True
                        result.Succeeded = True
                        LastQaidID = resultQaidId
                        ' SavedCount counts lines, while the message separately counts entries.
                        result.SavedCount = rows.Count
                        result.CreatedValueCount = createdIds.Count
                        result.Message = If(_settings.AppendToQaidID <= 0,
                                            "حُفظ " & savedQaids.ToString(Globalization.CultureInfo.InvariantCulture) & " قيد (" & rows.Count.ToString(Globalization.CultureInfo.InvariantCulture) & " سطر) غير مرحّل؛ رحّله من زر الترحيل بعد المراجعة.",
                                            "أُلحق " & rows.Count.ToString(Globalization.CultureInfo.InvariantCulture) & " سطر بالقيد المفتوح.") &
                                           If(createdIds.Count > 0, Environment.NewLine & "وأُنشئ " & createdIds.Count.ToString(Globalization.CultureInfo.InvariantCulture) & " حساب جديد في الدليل.", "")
                    Catch
                        ' Disposing an uncommitted transaction rolls it back;
                        ' the explicit rollback makes that local to this function.
                        Try
                            ' After a commit or an earlier rollback the transaction has no
                            ' connection, so no second rollback is tried. Rollback errors are
                            ' swallowed so that the original exception is the one rethrown.
                            If transaction.Connection IsNot Nothing Then transaction.Rollback()
                        Catch
                        End Try
                        Throw
                    End Try
                End Using
            End Using
        Catch ex As Exception
            ' Once the commit was reached, the gate is locked for this instance. A finished commit
            ' is still reported as success with a warning; an unconfirmed one is reported as a
            ' failure that may have saved.
            If committed Then
                ' The commit was reached; the import must not be repeated
                ' before the stored entries are checked.
                RememberCommitPublicationFailure(publicationCommitted)
                If publicationCommitted Then
                    result.Succeeded = True
                    LastQaidID = resultQaidId
                    result.Message = "تم حفظ القيود. تعذر إكمال تحديث العرض؛ لا تُعد الاستيراد وأعد فتح القيود للتحقق."
                    Return result
                End If
                Return SilaImportSaveResult.Fail("لم يصل تأكيد اعتماد القيود وقد تكون العملية اكتملت. احتفظ بالورقة ولا تُعد الاستيراد قبل التحقق.")
            End If
            ' For failures before commit, the message is prefixed with the blamed row (if any) and
            ' states that no entry and no account was saved.
            Dim refusal = SilaImportSaveResult.Fail(If(failedRow Is Nothing, "", "صف " & failedRow.RowNo.ToString(Globalization.CultureInfo.InvariantCulture) & ": ") & ex.Message & " — لم يُحفظ أي قيد ولا حساب.")
            If failedRow IsNot Nothing Then refusal.RowResults.Add(New SilaImportRowResult() With {.ClientKey = failedRow.ClientKey, .Status = SilaImportRowStatus.Failed, .Message = ex.Message})
            Return refusal
        End Try
        ' Runs only after a successful commit that created accounts. A failure to clear the cache
        ' keeps the result successful, but still locks the gate as committed and appends a notice.
        If result.CreatedValueCount > 0 Then
            Try
                SilaAccountClassService.ClearCache()
            Catch
                ' Accounts and lines already exist; a stale classification
                ' cache must not turn the completed save into an error.
                RememberCommitPublicationFailure(True)
                result.Message &= Environment.NewLine & "تم الحفظ؛ أعد فتح الدليل لتحديث الحسابات ولا تُعد الاستيراد."
            End Try
        End If
        Return result
    End Function
End Class
