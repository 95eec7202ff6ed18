' Checks business rules one at a time, some through public calls and several by reflection into
' non-public static helpers looked up by name. If such a helper is renamed, GetMethod returns
' Nothing and the test fails with a null reference. The only shared state changed is the module
' connection string, which is restored in Finally.
Imports TelvaBex

Public Class ProgramRulesTests
    <Fact>
    Public Sub ReferencePolicyShippedWithTheProgramKeepsSecretsOut()
        ' Only the dbo schema may be cloned. A password column and a token-like name must be
        ' flagged as secret, while an item name must not.
        Dim policy = VelratoReferencePolicy.Load()
        Assert.Equal({"dbo"}, policy.CloneSchemas.ToArray())
        Assert.NotNull(policy.SecretReason("dbo", "TblUser", "UserPassword"))
        Assert.True(policy.LooksSecret("ApiToken"))
        Assert.False(policy.LooksSecret("ItemName"))
    End Sub

    <Fact>
    Public Sub CrmDealNeedsQualificationToBeWonAndAReasonToBeLost()
        Dim won As New Dictionary(Of String, Object) From {{"StageId", 1L}, {"Status", "Won"}, {"Agreement", "signed"}, {"IsQualified", False}}
        ' With IsQualified False the won deal throws ArgumentException. The same dictionary passes
        ' once the flag is True, so qualification alone made it fail. A lost deal without a reason
        ' also throws.
        Assert.Throws(Of ArgumentException)(Sub() SilaCrmRules.ValidateDeal(won))
        won("IsQualified") = True
        SilaCrmRules.ValidateDeal(won)
        Dim lost As New Dictionary(Of String, Object) From {{"StageId", 1L}, {"Status", "Lost"}}
        Assert.Throws(Of ArgumentException)(Sub() SilaCrmRules.ValidateDeal(lost))
    End Sub

    <Fact>
    Public Sub PatientAgeReadsYearsDotMonths()
        Dim months As Integer
        ' 36.3 reads as 36 × 12 + 3 = 435 months; "36.30" and "-2" are refused.
        Assert.True(VelratoPatientAge.TryParseInput("36.3", months))
        Assert.Equal(435, months)
        Assert.False(VelratoPatientAge.TryParseInput("36.30", months))
        Assert.False(VelratoPatientAge.TryParseInput("-2", months))
    End Sub

    ''' <summary>
    ''' From 2000-06-15 to 2020-03-01 there are 19 full years. A further 8 full months follow, since
    ''' 2020-02-15 has passed but 2020-03-15 has not.
    ''' </summary>
    <Fact>
    Public Sub PatientAgePrintedFromTheBirthDateAloneCountsFullMonths()
        ' No stored month count; the birthday is still ahead in the print year.
        Assert.Equal(CObj("19Y 8M"), VelratoPatientAge.PrintParameter(New Date(2000, 6, 15), DBNull.Value, New Date(2020, 3, 1)))
    End Sub

    <Fact>
    Public Sub LabSampleScannedWithLeadingZerosIsItsFiveDigitAccession()
        ' Seven digits with leading zeros are read as a legacy key of five digits, so "0000015"
        ' becomes "00015".
        Dim key = LabResultService.ParseSampleKey("0000015")
        Assert.Equal(LabSampleKeyKind.Legacy, key.Kind)
        Assert.Equal("00015", key.Text)
    End Sub

    <Fact>
    Public Sub InvoiceGiftCountIsFullStepsTimesGiftsPerStep()
        ' Two gifts for every three sold: 7 sold are two full steps, so four gifts.
        Dim gifts = GetType(FrmFatora).GetMethod("GiftQuantity", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        ' 7 \ 3 = 2 full steps, and 2 steps × 2 gifts = 4. The one unit left over earns nothing.
        Assert.Equal(4, CInt(gifts.Invoke(Nothing, New Object() {7D, 3D, 2D})))
    End Sub

    <Fact>
    Public Sub OpeningEntryBooksAStockValueBelowZeroOnTheCreditSide()
        ' One account opens with a debit of 100; the stock (account 50) is worth -250 at cost, sold beyond what came in.
        Dim source As New DataSet()
        ' Each table carries only the columns read in this case: the program currency, a setting
        ' pointing at account 50, one account with a debit opening of 100, a rate of 1, and the
        ' stock total given as text.
        Dim prog = source.Tables.Add("Prog") : prog.Columns.Add("CurrID") : prog.Columns.Add("TreeType") : prog.Rows.Add(1, 1)
        Dim settings = source.Tables.Add("Static") : settings.Columns.Add("TreeID_TahtAltashgelCost") : settings.Columns.Add("TreeID_MakhzonLast") : settings.Rows.Add(0, 50)
        Dim accounts = source.Tables.Add("Accounts")
        For Each name In {"TreeID", "MelsavelFirstMa", "MelsavelFirstDa", "TreeCostID", "TreeCurrID"} : accounts.Columns.Add(name) : Next
        accounts.Rows.Add(10, 100, 0, 0, 1)
        Dim currencies = source.Tables.Add("Currency") : currencies.Columns.Add("CurrID") : currencies.Columns.Add("CurrSarf") : currencies.Rows.Add(1, 1)
        Dim stock = source.Tables.Add("StockTotal") : stock.Columns.Add("Amount") : stock.Rows.Add("-250.000")
        Dim build = GetType(FrmFatora).Assembly.GetType("TelvaBex.SilaQaidFirstLineCommitService", True).GetMethod("BuildOpeningLines", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
        Dim lines = CType(build.Invoke(Nothing, New Object() {source, False, 1L, 0L}), IEnumerable).Cast(Of Object)()
        Dim side = Function(line As Object, name As String) CDec(line.GetType().GetProperty(name).GetValue(line))
        Dim stockLine = lines.Single(Function(line) CLng(line.GetType().GetProperty("TreeID").GetValue(line)) = 50)
        ' The -250 stock value must appear as a positive 250 in Currda, with Currma at 0, rather
        ' than as a negative amount.
        Assert.Equal(0D, side(stockLine, "Currma"))
        Assert.Equal(250D, side(stockLine, "Currda"))
    End Sub

    <Fact>
    Public Sub ReceiptNumberAfterOneEndingInAnArabicNineCarries()
        ' The last receipt is numbered in Arabic-Indic digits, 19: the next is 20, written the same way.
        Dim nextSerial = GetType(SilaReceiptEntryService).GetMethod("GetNextSerial", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        ' The prefix is kept, 19 carries to 20, and the result is written back in the same
        ' Arabic-Indic digits.
        Assert.Equal("R-٢٠", CStr(nextSerial.Invoke(Nothing, New Object() {"R-١٩"})))
    End Sub

    <Fact>
    Public Sub SupportProcessRunnerReturnsOutputLargerThanThePipeBuffer()
        ' The child writes 200,000 characters to standard error, then as many to standard output.
        Dim output = New ZaldaTorProcessRunner().Execute("/bin/sh", "-c ""yes | head -c 200000 >&2; yes | head -c 200000""", TimeSpan.FromSeconds(20))
        Assert.Equal(200000, output.Length)
    End Sub

    <Fact>
    Public Sub AMonthAfterTheWordMonthIsReadWhateverWordOrYearFollows()
        ' March of this year with a word after it; November and March of 2024, the year after the month.
        Assert.Equal(Date.Today.Year & "-03-01", SilaDateRangeResolver.Resolve("مبيعات شهر ثلاثة للفرع", Nothing).From)
        Assert.Equal("2024-11-30", SilaDateRangeResolver.Resolve("مبيعات شهر احدى عشر 2024", Nothing).To)
        Assert.Equal("2024-03-01", SilaDateRangeResolver.Resolve("مبيعات شهر 3 سنة 2024", Nothing).From)
    End Sub

    <Fact>
    Public Sub ReceiptAmountWrittenBeforeADiscountIsTheAmount()
        Dim draft As New VelratoReceiptEntryDraft()
        Dim extract = GetType(SilaReceiptEntryService).GetMethod("ExtractAmounts", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        ' The number before the discount word is the amount (500), and the one after it is the
        ' discount (20).
        extract.Invoke(Nothing, New Object() {draft, "قبض من محمد 500 خصم 20", Nothing})
        Assert.Equal(500D, draft.Amount)
        Assert.Equal(20D, draft.Discount)
    End Sub

    <Fact>
    Public Sub ReceiptBatchPrintTakesTheBooksPickedAgainAfterOneBook()
        ' Book 3 alone is applied, then books 3 and 4 are picked.
        Dim draft As New SilaReceiptBatchPrintDraft()
        Dim apply = GetType(VelratoReceiptBatchPrintWizardService).GetMethod("ApplyBooksToPlan", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        draft.SelectedDocumentTypeIds.Add(3)
        ' Applying book 3 alone and then books 3 and 4 must leave only the multi-book filter set:
        ' document_type empty and document_types "3,4".
        apply.Invoke(Nothing, New Object() {draft})
        draft.SelectedDocumentTypeIds.Add(4)
        apply.Invoke(Nothing, New Object() {draft})
        Assert.Equal("", SilaSqlFilterBuilder.GetFilterValue(draft.Plan, "document_type"))
        Assert.Equal("3,4", SilaSqlFilterBuilder.GetFilterValue(draft.Plan, "document_types"))
    End Sub

    <Fact>
    Public Sub StockCountLineKeepsItsPlaceAndCountWhenItsExpiryIsSet()
        ' One counted line of a dated item, no other line of it: the expiry is set on the line.
        Using desk = SilaOfflineDeskController.Open(New SilaOfflineSession() With {.UserNo = 1})
            Dim line As New SilaDeskLine() With {.Item = New SilaSnapItem() With {.Id = 7, .HasExpiry = True}, .Quantity = 4D}
            Dim doc As New SilaDeskDocument() With {.Mode = SilaDeskMode.StockCount}
            doc.Lines.Add(line)
            Dim merged As Boolean
            ' An empty string means success. Merged stays False because no other line of item 7
            ' exists, and the same line object remains the only line.
            Assert.Equal("", desk.SetExpiry(doc, line, New Date(2027, 5, 1), merged))
            Assert.False(merged)
            Assert.Same(line, doc.Lines.Single())
            Assert.Equal(New Date(2027, 5, 1), line.Expiry.Value)
        End Using
    End Sub

    <Fact>
    Public Sub DebtClaimToARecipientWhoStoppedWhatsAppIsNotQueued()
        ' Two debtors; the first one's stored consent is Stopped.
        Dim preview = VelratoWhatsAppDebtClaimService.CreatePreview({
            New SilaWhatsAppDebtClaimInput With {.AccountId = 7, .Name = "سامي", .Phone = "+962795551234", .Message = "رصيدكم 100"},
            New SilaWhatsAppDebtClaimInput With {.AccountId = 8, .Name = "منى", .Phone = "+962795551235", .Message = "رصيدكم 50"}})
        ' The lookup answers Stopped for account 7, which moves to Excluded, while account 8 stays
        ' Eligible.
        Dim prepared = VelratoWhatsAppDebtClaimService.Prepare(preview, Function(recipient, account) If(account = 7, "Stopped", "Consented"))
        Assert.Equal(8L, prepared.Eligible.Single().AccountId)
        Assert.Equal(7L, prepared.Excluded.Single().AccountId)
    End Sub

    <Fact>
    Public Sub AccountAdvisorKeepsABankNameThatHoldsAFillerWord()
        ' The word for bank holds the filler word for paying inside it.
        Dim clean = GetType(SilaAccountingAdvisorService).GetMethod("CleanAccountPhrase", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        ' The leading word is dropped and the rest kept whole, even though the bank word contains
        ' the filler word.
        Assert.Equal("مصرف الجمهورية", CStr(clean.Invoke(Nothing, New Object() {"حساب مصرف الجمهورية"})))
    End Sub

    <Fact>
    Public Sub AWordBeginningWithTheShortAugustNameIsNoMonth()
        ' A word beginning like the short August name must not count as a month. Resolve reports
        ' "none", and StripDateExpressions returns the phrase unchanged.
        Assert.Equal("none", SilaDateRangeResolver.Resolve("مبيعات فرع ابو سليم", Nothing).Kind)
        Assert.Equal("مبيعات فرع ابو سليم", SilaDateRangeResolver.StripDateExpressions("مبيعات فرع ابو سليم"))
    End Sub

    <Fact>
    Public Sub ReceiptAmountBeforeATwoDigitBranchIsTheAmount()
        Dim draft As New VelratoReceiptEntryDraft()
        Dim extract = GetType(SilaReceiptEntryService).GetMethod("ExtractAmounts", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        ' The two-digit number after the branch word must not replace 500 as the amount.
        extract.Invoke(Nothing, New Object() {draft, "قبض من محمد 500 فرع 12", Nothing})
        Assert.Equal(500D, draft.Amount)
    End Sub

    <Fact>
    Public Sub AssistantShowsAPriceWithAFractionAsANumber()
        ' The decimal 12.5 is written with two places, as 12.50.
        Assert.Equal("12.50", SilaResultFormatter.FormatCellValue(Nothing, "price", 12.5D))
    End Sub

    <Fact>
    Public Sub NursingNotesThatCannotBeReadAreAFailureNotAnEmptyList()
        ' The company's server refuses the connection: nothing listens on its port.
        Dim data = CType(GetType(FrmMain).Assembly.GetType("TelvaBex.TelvaBexModule", True).GetField("OBJ").GetValue(Nothing), PrivaFen.MainLibalary.EvnolorLibalary)
        Dim was = data.SQLconn.ConnectionString
        ' Port 1 on loopback refuses the connection, and the 3-second timeout bounds the wait.
        ' ListNotes must throw SqlException, not return an empty list, and the original string is
        ' restored in Finally.
        data.SQLconn.ConnectionString = "Data Source=127.0.0.1,1;Initial Catalog=Clinic;User ID=sa;Password=sa;Connect Timeout=3"
        Try
            Assert.Throws(Of SqlClient.SqlException)(Function() VelratoNursingNoteService.ListNotes(5))
        Finally
            data.SQLconn.ConnectionString = was
        End Try
    End Sub
End Class
