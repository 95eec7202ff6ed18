' Validates, saves, posts, unposts, locks, deletes, reads and navigates financial vouchers, and
' creates their books, using parameterised ADO.NET commands against SQL Server. A save turns a
' draft into a Plan through PlanDraft. It then writes the voucher row, its TblQaidNo entry header
' and one TblQaid row per planned line, and can approve through ApproveWithin in the same
' serializable transaction. Save, RunAction and CreateBook open their own connection and
' transaction. The Friend *Within and InTransaction methods run inside a caller's open transaction
' and leave commit or rollback to the caller. Each change to an existing voucher first rereads it
' through ReadHeader under update locks.
Imports System.Data.SqlClient

''' <summary>
''' شاشة السندات المالية: the financial voucher, a header account and its
''' lines stored as a journal entry (TblQaidNo/TblQaid). A pending document
''' (DocumentWait=1) has no effect on balances; approving it posts the entry.
''' </summary>
Public NotInheritable Class VelratoFinancialTxnService
    ' Document-types-list code of the “سند مالي” desktop form.
    Public Const DocumentKind As Integer = 25
    ''' <summary>
    ''' Must stay in step with the TblFinancialTxnNo_ pattern that PlanDraft checks, since books
    ''' whose numbering table is named otherwise are refused there.
    ''' </summary>
    Private Const NumberTablePrefix As String = "TblFinancialTxnNo_"

    Private Sub New()
    End Sub

#Region "AtomicOperations"

    Private Shared Function Cmd(c As SqlConnection, tx As SqlTransaction, sql As String, ParamArray pairs() As Object) As SqlCommand
        Dim command As New SqlCommand(sql, c, tx) With {.CommandTimeout = 120}
        For i = 0 To If(pairs Is Nothing, -1, pairs.Length - 2) Step 2
            Dim value = pairs(i + 1)
            command.Parameters.AddWithValue(Convert.ToString(pairs(i), Globalization.CultureInfo.InvariantCulture), If(value, DBNull.Value))
        Next
        Return command
    End Function

    ''' <summary>
    ''' Folds both Nothing and DBNull into Nothing, so callers test existence with IsNot Nothing.
    ''' ColumnExists and TableExists rely on this, because COL_LENGTH and OBJECT_ID yield NULL for a
    ''' missing object.
    ''' </summary>
    Private Shared Function Scalar(c As SqlConnection, tx As SqlTransaction, sql As String, ParamArray pairs() As Object) As Object
        Using command = Cmd(c, tx, sql, pairs)
            Dim value = command.ExecuteScalar()
            Return If(value Is Nothing OrElse IsDBNull(value), Nothing, value)
        End Using
    End Function

    ''' <summary>
    ''' Reads the whole result set into a new DataTable. A query matching nothing still yields a
    ''' table with its columns and zero rows, which callers test through Rows.Count.
    ''' </summary>
    Private Shared Function Table(c As SqlConnection, tx As SqlTransaction, sql As String, ParamArray pairs() As Object) As DataTable
        Using command = Cmd(c, tx, sql, pairs), sda As New SqlDataAdapter(command)
            Dim dt As New DataTable
            sda.Fill(dt)
            Return dt
        End Using
    End Function

    ''' <summary>
    ''' Used for statements that return no rows, including the app-lock batch in InsertDocument and
    ''' the CREATE TABLE in CreateBook.
    ''' </summary>
    Private Shared Function Run(c As SqlConnection, tx As SqlTransaction, sql As String, ParamArray pairs() As Object) As Integer
        Using command = Cmd(c, tx, sql, pairs)
            Return command.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' Converts through Decimal and then CLng, so 12.5 becomes 12 and 13.5 becomes 14 (CLng rounds
    ''' halves to even). NULL, non-numeric text and values beyond the Long range all yield 0 instead
    ''' of throwing.
    ''' </summary>
    Private Shared Function Num(value As Object) As Long
        If value Is Nothing OrElse IsDBNull(value) Then Return 0
        Try
            Return CLng(Convert.ToDecimal(value, Globalization.CultureInfo.InvariantCulture))
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Same NULL and failure rules as Num, but keeps the fraction. Every amount and flag comparison
    ''' in the file depends on the 0 fallback.
    ''' </summary>
    Private Shared Function Dec(value As Object) As Decimal
        If value Is Nothing OrElse IsDBNull(value) Then Return 0
        Try
            Return Convert.ToDecimal(value, Globalization.CultureInfo.InvariantCulture)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Collapses each run of whitespace, including tabs and line breaks, into one space and trims
    ''' the ends, e.g. "  A \n  B " becomes "A B"; NULL yields an empty string. Notes, names and
    ''' document numbers pass through here before length checks and comparisons.
    ''' </summary>
    Private Shared Function Txt(value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return Text.RegularExpressions.Regex.Replace(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), "\s+", " ").Trim()
    End Function

    ''' <summary>
    ''' Schema probe guarding optional columns, so the same code runs against databases with and
    ''' without them. The table name is always qualified with dbo.
    ''' </summary>
    Private Shared Function ColumnExists(c As SqlConnection, tx As SqlTransaction, tableName As String, columnName As String) As Boolean
        Return Scalar(c, tx, "SELECT COL_LENGTH(@t,@c)", "@t", "dbo." & tableName, "@c", columnName) IsNot Nothing
    End Function

    Private Shared Function TableExists(c As SqlConnection, tx As SqlTransaction, tableName As String) As Boolean
        Return Scalar(c, tx, "SELECT OBJECT_ID(@t,N'U')", "@t", "dbo." & tableName) IsNot Nothing
    End Function

    ''' <summary>
    ''' Reads one setting column from the first group-0 TblProgSetting row (lowest IDNumber) and
    ''' treats any non-zero value as on. A missing column counts as off. The column name is placed
    ''' in the SQL text only after ColumnExists has found it.
    ''' </summary>
    Private Shared Function CompanyFlag(c As SqlConnection, tx As SqlTransaction, columnName As String) As Boolean
        If Not ColumnExists(c, tx, "TblProgSetting", columnName) Then Return False
        Return Dec(Scalar(c, tx, "SELECT TOP(1) CONVERT(decimal(19,4),ISNULL([" & columnName & "],0)) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber")) <> 0
    End Function

    ''' <summary>
    ''' Inserts one row from a name/value map, keeping only keys that match columns of the table
    ''' (case-insensitive); keys for absent columns are dropped without error. A table with no
    ''' columns, i.e. one that does not exist, throws. When outputColumn names a real column, the
    ''' inserted value is returned; an empty or unknown outputColumn returns Nothing.
    ''' </summary>
    Private Shared Function InsertRow(c As SqlConnection, tx As SqlTransaction, tableName As String, values As IDictionary(Of String, Object), outputColumn As String) As Object
        Dim columns As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using command = Cmd(c, tx, "SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(@t)", "@t", "dbo." & tableName), dr = command.ExecuteReader()
            While dr.Read()
                columns.Add(Convert.ToString(dr(0), Globalization.CultureInfo.InvariantCulture))
            End While
        End Using
        If columns.Count = 0 Then Throw New InvalidOperationException("الجدول غير موجود: " & tableName)

        Dim insertColumns As New List(Of String)
        Dim parameters As New List(Of SqlParameter)
        For Each item In values
            If columns.Contains(item.Key) Then
                Dim parameterName = "@p" & parameters.Count.ToString(Globalization.CultureInfo.InvariantCulture)
                insertColumns.Add("[" & item.Key & "]")
                parameters.Add(New SqlParameter(parameterName, If(item.Value, DBNull.Value)))
            End If
        Next

        ' The generated key is captured with OUTPUT ... INTO a table variable and then selected.
        ' SQL Server rejects a bare OUTPUT clause on a table with enabled triggers, and the INTO
        ' form avoids that rule. Column names come from map keys already matched against
        ' sys.columns.
        Dim returnsId = outputColumn <> "" AndAlso columns.Contains(outputColumn)
        Dim sql = If(returnsId, "DECLARE @velratoInsertedIds TABLE([ID] bigint); ", "") &
            "INSERT INTO dbo.[" & tableName & "] (" & String.Join(",", insertColumns) & ") " &
            If(returnsId, "OUTPUT INSERTED.[" & outputColumn & "] INTO @velratoInsertedIds([ID]) ", "") &
            "VALUES (" & String.Join(",", parameters.Select(Function(p) p.ParameterName)) & ");" &
            If(returnsId, " SELECT [ID] FROM @velratoInsertedIds;", "")

        Using command As New SqlCommand(sql, c, tx) With {.CommandTimeout = 120}
            command.Parameters.AddRange(parameters.ToArray())
            If returnsId Then
                Dim value = command.ExecuteScalar()
                ' Getting no row back is treated as a failure, so callers never receive an empty
                ' key.
                If value Is Nothing OrElse IsDBNull(value) Then Throw New InvalidOperationException("تعذر توليد " & outputColumn & " من " & tableName & ".")
                Return value
            End If
            command.ExecuteNonQuery()
            Return Nothing
        End Using
    End Function

    ' Next serial for a new document: follows the last serial of the book.
    Private Shared Function GetNextSerial(serial As String) As String
        ' Adds one to the last decimal digit with carry, walking right to left and skipping
        ' non-digits, so letters and separators stay in place: "A-009" gives "A-010", "1-9" gives
        ' "2-0". When every digit carries, "1" is prefixed to the whole text: "99" gives "100",
        ' "A9" gives "1A0", and "X" gives "1X". Digits of any Unicode decimal script stay in their
        ' script, since the carry steps nine code points back within that script's digit range.
        ' Empty or Nothing yields an empty string.
        Dim text = If(serial, "").Trim()
        If text = "" Then Return ""
        Dim chars = text.ToCharArray()
        For i = chars.Length - 1 To 0 Step -1
            If Char.IsDigit(chars(i)) Then
                If Globalization.CharUnicodeInfo.GetDecimalDigitValue(chars(i)) = 9 Then
                    chars(i) = ChrW(AscW(chars(i)) - 9)
                Else
                    chars(i) = ChrW(AscW(chars(i)) + 1)
                    Return New String(chars)
                End If
            End If
        Next
        Return "1" & New String(chars)
    End Function

    Private Shared Function GetNextDocumentNo(c As SqlConnection, tx As SqlTransaction, sheetId As Long, financialTxnId As Long) As String
        ' The last number comes from the book's highest FinancialTxnID other than the one just
        ' reserved, with no Del filter, so deleted vouchers still count. The serial derived from
        ' it is passed to VelratoDocumentNumbering.NextOrClassic with the book id. InsertDocument
        ' replaces an empty result with the identity.
        Dim last = Txt(Scalar(c, tx, "SELECT TOP(1) DocumentNo FROM dbo.TblFinancialTxn WHERE FinancialTxnID<>@id AND DocumentType=@s ORDER BY FinancialTxnID DESC", "@id", financialTxnId, "@s", sheetId))
        Dim serial = GetNextSerial(last)
        Return VelratoDocumentNumbering.NextOrClassic(c, tx, sheetId, serial, Nothing)
    End Function

    ''' <summary>
    ''' Builds a failed result. Code is a stable key such as BOOK or SHIFT, and Message is the text
    ''' shown to the user.
    ''' </summary>
    Private Shared Function Refused(code As String, message As String) As SilaFinancialTxnResult
        Return New SilaFinancialTxnResult With {.Succeeded = False, .Code = code, .Message = message}
    End Function

    ''' <summary>
    ''' Formats amounts for refusal messages with thousands separators and at most three decimals,
    ''' e.g. 1234.5 as "1,234.5", matching the three-decimal limit PlanDraft enforces.
    ''' </summary>
    Private Shared Function Money(value As Decimal) As String
        Return value.ToString("#,##0.###", Globalization.CultureInfo.InvariantCulture)
    End Function

#End Region

#Region "Planning"

    ' Heavy-data company flag: when set, the ledger balances are not
    ' refreshed on approval, unapproval or deletion.
    Friend Shared Function SkipBalances(c As SqlConnection, tx As SqlTransaction) As Boolean
        ' True when any group-0 settings row has the flag non-zero. Unlike CompanyFlag, this
        ' counts every such row instead of reading only the first.
        Return Dec(Scalar(c, tx, "SELECT COUNT(*) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 AND ISNULL(SkipSetItemOrHesabMelsavel,0)<>0")) > 0
    End Function

    ' Open shift of a shift employee; refuses when no shift is open.
    ' Users who are not shift employees get 0.
    Private Shared Function OpenShiftOf(c As SqlConnection, tx As SqlTransaction, userNo As Long, ByRef refusal As SilaFinancialTxnResult) As Long
        ' Returns 0 with no refusal for user 0, for databases without IsShiftEmployee, and for
        ' users whose flag is 0 or who are not found. For a shift employee it picks the newest
        ' open shift (ShiftStatus 0) that the user owns or, when TblUserShiftMember exists,
        ' belongs to as an active member (MemberStatus 0). Finding no such shift, or no
        ' TblUserShift table, yields the SHIFT refusal. Callers must test refusal before using the
        ' returned id.
        refusal = Nothing
        If userNo = 0 OrElse Not ColumnExists(c, tx, "TblUser", "IsShiftEmployee") Then Return 0
        If Dec(Scalar(c, tx, "SELECT ISNULL(IsShiftEmployee,0) FROM dbo.TblUser WHERE UserNo=@u", "@u", userNo)) = 0 Then Return 0
        If Not TableExists(c, tx, "TblUserShift") Then
            refusal = Refused("SHIFT", "لا توجد وردية مفتوحة لك؛ افتح ورديتك ثم أعد المحاولة.")
            Return 0
        End If
        Dim memberAllowed = If(TableExists(c, tx, "TblUserShiftMember"),
            " OR EXISTS(SELECT 1 FROM dbo.TblUserShiftMember m WHERE m.ShiftID=s.ShiftID AND m.UserNo=@u AND ISNULL(m.MemberStatus,0)=0)", "")
        ' The member clause is appended only when its table exists, so the query never names a
        ' missing table.
        Dim shift = Num(Scalar(c, tx, "SELECT TOP(1) s.ShiftID FROM dbo.TblUserShift s WHERE ISNULL(s.ShiftStatus,0)=0 AND (s.UserNo=@u" & memberAllowed & ") ORDER BY s.ShiftID DESC", "@u", userNo))
        If shift <= 0 Then refusal = Refused("SHIFT", "لا توجد وردية مفتوحة لك؛ افتح ورديتك ثم أعد المحاولة.")
        Return shift
    End Function

    ''' <summary>Line totals and the header's derived sides: the header takes
    ''' credit equal to the lines' debit and debit equal to their credit.</summary>
    Public Shared Function ComputeTotals(draft As SilaFinancialTxnDraft) As SilaFinancialTxnTotals
        ' Negative amounts are clamped to 0 here instead of being refused; PlanDraft refuses them
        ' on save. Example: debits 100 and 50 with a credit of 30 give Debit 150, Credit 30,
        ' HeaderCredit 150 and HeaderDebit 30. A Nothing draft returns all zeros.
        Dim totals As New SilaFinancialTxnTotals
        If draft Is Nothing Then Return totals
        For Each line In draft.Lines
            If line Is Nothing Then Continue For
            totals.Debit += Math.Max(0D, line.Debit)
            totals.Credit += Math.Max(0D, line.Credit)
        Next
        totals.HeaderCredit = totals.Debit
        totals.HeaderDebit = totals.Credit
        Return totals
    End Function

    ' Validates a draft against the company books and converts it into a flat
    ' database plan: line amounts in the document and the base currency, and
    ' the header lines derived from the line totals.
    Private Shared Function PlanDraft(c As SqlConnection, cs As String, draft As SilaFinancialTxnDraft, userNo As Long,
                    sessionBranchId As Long, rights As SilaFinancialTxnRights, ByRef plan As Plan,
                    Optional tx As SqlTransaction = Nothing, Optional classes As IDictionary(Of Long, String) = Nothing) As SilaFinancialTxnResult
        ' Returns Nothing and sets plan on success, or returns a refusal with plan left Nothing,
        ' so plan may be used only when the result is Nothing. Checks run in a fixed order and the
        ' first failure wins: book, date, note, currency, book accounts, header account, cost
        ' centre, each line, then the derived header side. With tx supplied, every read happens
        ' inside the caller's transaction.
        plan = Nothing
        If draft Is Nothing Then Return Refused("DRAFT", "بيانات السند ناقصة.")
        If Not TableExists(c, tx, "TblFinancialTxn") Then Return Refused("SCHEMA", "تحتاج قاعدة البيانات إلى تحديث لسند مالي؛ أعد تسجيل الدخول بعد تحديث البرنامج.")

        Dim candidate As New Plan
        ' Only books that LoadBooks returns for this user, session branch and DocumentKind are
        ' accepted. A SheetID outside that list is refused as BOOK even when the book exists.
        Dim books = SilaAccountTransactionService.LoadBooks(c, tx, userNo, sessionBranchId, {DocumentKind})
        candidate.Sheet = books.AsEnumerable().FirstOrDefault(Function(b) Num(b("SheetID")) = draft.SheetID)
        If candidate.Sheet Is Nothing Then Return Refused("BOOK", "الدفتر المختار ليس دفتر سند مالي مسموحًا لك؛ اختر دفترًا من دفاترك.")
        candidate.SheetName = Txt(candidate.Sheet("SheetName"))
        candidate.NumberTable = Txt(candidate.Sheet("TblNoName"))
        ' InsertRow later splices the numbering table name into INSERT text. The name must
        ' therefore be exactly TblFinancialTxnNo_ followed by digits, the form CreateBook makes,
        ' and the table must carry an identity column FinancialTxnID, which InsertDocument uses to
        ' reserve the voucher id.
        If Not Text.RegularExpressions.Regex.IsMatch(candidate.NumberTable, "^TblFinancialTxnNo_[0-9]+$") OrElse Scalar(c, tx, "SELECT 1 FROM sys.identity_columns WHERE object_id=OBJECT_ID(@t) AND name='FinancialTxnID'", "@t", "dbo." & candidate.NumberTable) Is Nothing Then
            Return Refused("BOOK", "جدول ترقيم الدفتر «" & candidate.SheetName & "» غير صالح؛ أعد حفظ الدفتر من شاشة الدفاتر.")
        End If

        ' ----- Header --------------------------------------------------------
        If draft.DocumentDate.Year < 2000 OrElse draft.DocumentDate.Year > 2100 Then Return Refused("DATE", "تاريخ السند غير صالح.")
        ' The time of day is dropped, so a draft dated 14:30 on a day is stored as midnight of
        ' that day.
        candidate.DocumentDate = draft.DocumentDate.Date
        candidate.Note = Txt(draft.Note)
        If candidate.Note.Length > 500 Then Return Refused("NOTE", "البيان أطول من 500 حرف.")
        ' An item without its project is refused at header level. The same rule is applied again
        ' to each line after inheritance.
        If draft.ProjectItemID > 0 AndAlso draft.ProjectID <= 0 Then Return Refused("PROJECT", "اختر المشروع قبل بنده.")

        candidate.BaseCurrID = SilaAccountTransactionService.BaseCurrencyId(c, tx)
        ' A CurrID of 0 or less means the base currency; Rate then keeps its default of 1, so base
        ' and document amounts are equal. Another currency needs the licence, a currency row that
        ' is not deleted, and a positive rate. A rate typed on the draft wins over the stored
        ' CurrSarf and is rounded to 4 places away from zero, e.g. 3.75005 becomes 3.7501.
        candidate.CurrID = If(draft.CurrID <= 0, candidate.BaseCurrID, draft.CurrID)
        If candidate.CurrID <> candidate.BaseCurrID Then
            If Not rights.CurrencyLicensed Then Return Refused("CURRENCY", "تعدد العملات غير مرخّص لهذه الشركة؛ السند بعملة النظام فقط.")
            Dim currency = Table(c, tx, "SELECT ISNULL(CurrSarf,0) AS CurrSarf FROM dbo.TblCurrency WHERE CurrID=@id AND ISNULL(Del,0)<>1", "@id", candidate.CurrID)
            If currency.Rows.Count = 0 Then Return Refused("CURRENCY", "العملة المختارة غير موجودة.")
            candidate.Rate = Math.Round(If(draft.CurrSarf > 0, draft.CurrSarf, Dec(currency.Rows(0)("CurrSarf"))), 4, MidpointRounding.AwayFromZero)
            If candidate.Rate <= 0 Then Return Refused("CURRENCY", "سعر صرف العملة المختارة غير مضبوط.")
        End If

        ' Book rules are checked here against the line ids as typed. Save and ReplaceWithin check
        ' them again inside the transaction, after party lines have been turned into posting
        ' accounts.
        Dim bookGroupRefusal = BookAccountRefusal(c, tx, draft.SheetID, draft.HeaderTreeID, draft.Lines.Where(Function(l) l IsNot Nothing).Select(Function(l) l.TreeID), rights.OverrideBookAccountGroup)
        If bookGroupRefusal IsNot Nothing Then Return bookGroupRefusal

        ' The header account gets the same class resolution and the same Problem and IsHidden
        ' checks as a line account.
        Dim header = ReadPlannedAccount(c, tx, cs, draft.HeaderTreeID, userNo, classes)
        If draft.HeaderTreeID <= 0 Then Return Refused("HEADER", "اختر «الحساب الرئيسي» في رأس السند.")
        If header.Problem <> "" Then Return Refused("HEADER", header.Problem)
        If header.IsHidden AndAlso Not rights.SeeHiddenAccounts Then Return Refused("HIDDEN", "«" & header.Name & "» حساب مخفي وليس لديك صلاحية التعامل مع الحسابات المخفية.")

        Dim needCost = CompanyFlag(c, tx, "EnterTreeCost")
        Dim projects = CompanyFlag(c, tx, "UseProjects") AndAlso CompanyFlag(c, tx, "EnterProject")
        Dim userCost = Num(Scalar(c, tx, "SELECT ISNULL(TreeCostID,0) FROM dbo.TblUser WHERE UserNo=@u", "@u", userNo))
        Dim bookCost = Num(candidate.Sheet("QaidTreeCostID"))
        ' Cost centre precedence is the header's own choice, then the book's QaidTreeCostID, then
        ' the user's TreeCostID. Example: header 0, book 0 and user 14 give 14. Lines without
        ' their own centre inherit this value, and the derived header lines use it too.
        Dim costCenter = If(draft.HeaderTreeCostID > 0, draft.HeaderTreeCostID, If(bookCost > 0, bookCost, userCost))
        If needCost AndAlso costCenter <= 0 Then Return Refused("COST_CENTER", "مركز التكلفة مطلوب في هذه الشركة؛ اختره في رأس السند.")

        ' ----- Lines ---------------------------------------------------------
        Dim accounts As New Dictionary(Of Long, SilaAccountTxnAccount)
        ' The C-suffixed totals are in the document currency and the others in base currency; they
        ' become the derived header amounts once every line passes. The accounts dictionary makes
        ' ReadPlannedAccount run once per distinct TreeID.
        Dim totalMaC, totalDaC, totalMa, totalDa As Decimal
        Dim rowNo = 0
        For Each line In draft.Lines
            ' rowNo counts every slot, Nothing and blank ones included, so messages name a line by
            ' its position in draft.Lines counted from 1.
            rowNo += 1
            If line Is Nothing Then Continue For
            Dim prefix = "السطر " & rowNo.ToString(Globalization.CultureInfo.InvariantCulture) & ": "
            If line.Debit < 0 OrElse line.Credit < 0 Then Return Refused("AMOUNT", prefix & "اكتب المبلغ موجبًا في «مدين» أو «دائن».")
            If line.Debit > 0 AndAlso line.Credit > 0 Then Return Refused("AMOUNT", prefix & "اكتب المبلغ في «مدين» أو «دائن» لا في الاثنين.")
            ' A row with neither amount nor account is skipped as empty. An account without an
            ' amount is refused.
            If line.Debit = 0 AndAlso line.Credit = 0 Then
                If line.TreeID <= 0 Then Continue For
                Return Refused("AMOUNT", prefix & "اكتب المبلغ في «مدين» أو «دائن».")
            End If
            Dim foreign = If(line.Debit > 0, line.Debit, line.Credit)
            ' Document-currency amounts may carry at most three decimals: 10.125 passes, 10.1255
            ' is refused.
            If Math.Round(foreign, 3) <> foreign Then Return Refused("AMOUNT", prefix & "المبلغ بأكثر من ثلاث منازل عشرية.")
            If line.TreeID <= 0 Then Return Refused("ACCOUNT", prefix & "اختر الحساب.")
            ' Rows on the header account are generated below from the totals, and LoadCore drops
            ' rows on the header account when reading back. A typed line on it would therefore
            ' vanish on reload.
            If line.TreeID = draft.HeaderTreeID Then Return Refused("ACCOUNT", prefix & "لا يُكتب سطر على الحساب الرئيسي نفسه؛ سطره يُحسب تلقائيًا.")

            Dim account As SilaAccountTxnAccount = Nothing
            If Not accounts.TryGetValue(line.TreeID, account) Then
                account = ReadPlannedAccount(c, tx, cs, line.TreeID, userNo, classes)
                accounts(line.TreeID) = account
            End If
            If account.Problem <> "" Then Return Refused("ACCOUNT", prefix & account.Problem)
            If account.IsHidden AndAlso Not rights.SeeHiddenAccounts Then Return Refused("HIDDEN", prefix & "«" & account.Name & "» حساب مخفي وليس لديك صلاحية التعامل مع الحسابات المخفية.")
            ' Account nature: a debit needs IsMa and a credit needs IsDa, unless the user's rights
            ' skip the check.
            If Not rights.SkipAccountNature Then
                If line.Debit > 0 AndAlso Not account.IsMa Then Return Refused("NATURE", prefix & "طبيعة الحساب «" & account.Name & "» دائنة ولا يقبل الجانب المدين.")
                If line.Credit > 0 AndAlso Not account.IsDa Then Return Refused("NATURE", prefix & "طبيعة الحساب «" & account.Name & "» مدينة ولا يقبل الجانب الدائن.")
            End If
            Dim lineCost = If(line.TreeCostID > 0, line.TreeCostID, costCenter)
            ' The centre in force, the line's own or the inherited one, must exist and not be
            ' deleted. With EnterTreeCost on, a line left with no centre at all is refused.
            If lineCost > 0 AndAlso Scalar(c, tx, "SELECT 1 FROM dbo.TblTreeCost WHERE TreeCostID=@id AND ISNULL(Del,0)<>1", "@id", lineCost) Is Nothing Then Return Refused("COST_CENTER", prefix & "مركز التكلفة المختار غير موجود.")
            If needCost AndAlso lineCost <= 0 Then Return Refused("COST_CENTER", prefix & "مركز التكلفة مطلوب في هذه الشركة.")
            Dim lineProject = If(line.ProjectID > 0, line.ProjectID, draft.ProjectID)
            ' A line with its own project keeps only its own item, even 0. Otherwise it takes its
            ' own item, or else the header's, together with the header's project. Example: header
            ' project 5 item 7 and line project 0 item 0 give project 5 item 7. Line project 9
            ' item 0 gives project 9 item 0, since item 7 belongs to project 5.
            Dim lineProjectItem = If(line.ProjectID > 0, line.ProjectItemID, If(line.ProjectItemID > 0, line.ProjectItemID, draft.ProjectItemID))
            If lineProjectItem > 0 AndAlso lineProject <= 0 Then Return Refused("PROJECT", prefix & "اختر المشروع قبل بنده.")
            ' With projects on, accounts that VelratoAccountClassifier counts as profit and loss
            ' need a project on the line or on the header.
            If projects AndAlso lineProject <= 0 AndAlso VelratoAccountClassifier.IsProfitAndLoss(account.AccountClass) Then Return Refused("PROJECT", prefix & "«" & account.Name & "» من الإيرادات أو المصروفات ويلزمه مشروع في هذه الشركة.")

            Dim planned = New PlannedLine With {.TreeID = line.TreeID, .CostCenterID = lineCost, .ProjectID = lineProject,
                .ProjectItemID = If(lineProject > 0, lineProjectItem, 0)}
            ' An empty line note falls back to the header note, and the 500-character limit is
            ' applied after that substitution.
            planned.Note = If(Txt(line.Note) = "", candidate.Note, Txt(line.Note))
            If planned.Note.Length > 500 Then Return Refused("NOTE", prefix & "البيان أطول من 500 حرف.")
            ' Example at rate 3.75: a debit of 100.125 gives CurrMa 100.125 and Ma 375.469
            ' (375.46875 rounded to 3 places away from zero). Base amounts are rounded per line
            ' and then summed, so the header side equals the sum of the rounded lines and the
            ' entry balances in both currencies.
            If line.Debit > 0 Then
                planned.CurrMa = foreign
                planned.Ma = Math.Round(foreign * candidate.Rate, 3, MidpointRounding.AwayFromZero)
                totalMaC += planned.CurrMa : totalMa += planned.Ma
            Else
                planned.CurrDa = foreign
                planned.Da = Math.Round(foreign * candidate.Rate, 3, MidpointRounding.AwayFromZero)
                totalDaC += planned.CurrDa : totalDa += planned.Da
            End If
            candidate.Lines.Add(planned)
        Next
        ' A draft whose lines were all blank or Nothing has nothing to post and is refused.
        If candidate.Lines.Count = 0 Then Return Refused("LINES", "اكتب سطرًا واحدًا على الأقل (الحساب والمبلغ في «مدين» أو «دائن»).")
        ' With projects on, a profit-and-loss header account needs the header project, since the
        ' derived header lines take draft.ProjectID.
        If projects AndAlso draft.ProjectID <= 0 AndAlso VelratoAccountClassifier.IsProfitAndLoss(header.AccountClass) Then Return Refused("PROJECT", "«" & header.Name & "» من الإيرادات أو المصروفات ويلزمه مشروع في رأس السند.")

        ' ----- Derive the header side ----------------------------------------
        Dim headerNote = If(candidate.Note = "", "", candidate.Note)
        ' The lines' debits become one header credit row and the lines' credits one header debit
        ' row, so a voucher with both sides yields two header rows. Example: a line debit of 100
        ' and a line credit of 40 give header Da 100 and header Ma 40, 140 on each side. The
        ' header's nature is checked against the side it receives.
        If totalMaC > 0 Then
            If Not rights.SkipAccountNature AndAlso Not header.IsDa Then Return Refused("NATURE", "طبيعة الحساب «" & header.Name & "» مدينة ولا يقبل الجانب الدائن المحسوب (" & Money(totalMaC) & ").")
            candidate.Lines.Add(New PlannedLine With {.TreeID = draft.HeaderTreeID, .CostCenterID = costCenter, .ProjectID = draft.ProjectID,
                .ProjectItemID = If(draft.ProjectID > 0, draft.ProjectItemID, 0), .CurrDa = totalMaC, .Da = totalMa, .Note = headerNote})
        End If
        If totalDaC > 0 Then
            If Not rights.SkipAccountNature AndAlso Not header.IsMa Then Return Refused("NATURE", "طبيعة الحساب «" & header.Name & "» دائنة ولا يقبل الجانب المدين المحسوب (" & Money(totalDaC) & ").")
            candidate.Lines.Add(New PlannedLine With {.TreeID = draft.HeaderTreeID, .CostCenterID = costCenter, .ProjectID = draft.ProjectID,
                .ProjectItemID = If(draft.ProjectID > 0, draft.ProjectItemID, 0), .CurrMa = totalDaC, .Ma = totalDa, .Note = headerNote})
        End If
        ' plan is assigned only after every check has passed.
        plan = candidate
        Return Nothing
    End Function

    ' Inside a transaction with preloaded classes, the account class is taken
    ' from the nearest classified ancestor, else from the preloaded map.
    Private Shared Function ReadPlannedAccount(c As SqlConnection, tx As SqlTransaction, cs As String, treeID As Long,
                    userNo As Long, classes As IDictionary(Of Long, String)) As SilaAccountTxnAccount
        ' Without a transaction or a class map, the account goes to ReadAccount unchanged.
        ' Otherwise the class is searched upward through TreeParentID, stopping after 12 parent
        ' steps, and the nearest non-empty AccountClass is normalised and wins. The map value
        ' stays only when the AccountClass column is missing or no level in range has a class.
        ' Example: account 500 unclassified, parent 50 with class X, grandparent 5 with class Y
        ' gives X.
        If tx Is Nothing OrElse classes Is Nothing Then Return SilaAccountTransactionService.ReadAccount(c, tx, cs, treeID, userNo)
        Dim resolved = ""
        classes.TryGetValue(treeID, resolved)
        If Scalar(c, tx, "SELECT COL_LENGTH(N'dbo.TblTree',N'AccountClass')") IsNot Nothing Then
            Dim own = Scalar(c, tx, ";WITH chain AS(SELECT TreeID,TreeParentID,AccountClass,0 Depth FROM dbo.TblTree WHERE TreeID=@id UNION ALL SELECT p.TreeID,p.TreeParentID,p.AccountClass,ch.Depth+1 FROM dbo.TblTree p JOIN chain ch ON p.TreeID=ch.TreeParentID WHERE ch.Depth<12) SELECT TOP(1) AccountClass FROM chain WHERE ISNULL(AccountClass,N'')<>N'' ORDER BY Depth OPTION(MAXRECURSION 12)",
                                        "@id", treeID)
            If own IsNot Nothing AndAlso own IsNot DBNull.Value Then resolved = VelratoAccountClassifier.Normalize(Txt(own))
        End If
        Return SilaAccountTransactionService.ReadAccountWithClass(c, tx, cs, treeID, userNo, If(resolved, ""))
    End Function

#End Region

#Region "Save"

    ''' <summary>
    ''' Public entry: rights come from SilaFinancialTxnRights.ForMutation for this user, while the
    ''' Friend overload receives them ready-made.
    ''' </summary>
    Public Shared Function Save(cs As String, draft As SilaFinancialTxnDraft, userNo As Long, asApproved As Boolean, sessionBranchId As Long) As SilaFinancialTxnResult
        Return Save(cs, draft, userNo, asApproved, sessionBranchId, SilaFinancialTxnRights.ForMutation(cs, userNo))
    End Function

    Friend Shared Function Save(cs As String, draft As SilaFinancialTxnDraft, userNo As Long, asApproved As Boolean, sessionBranchId As Long, rights As SilaFinancialTxnRights, Optional writeHistory As Boolean = True) As SilaFinancialTxnResult
        ' Rights are checked before any connection opens: access first, then create or
        ' edit-pending depending on FinancialTxnID, then approve when asApproved is set.
        If rights Is Nothing OrElse Not rights.Access Then Return Refused("RIGHTS", "ليس لديك صلاحية فتح «سند مالي».")
        If draft Is Nothing Then Return Refused("DRAFT", "بيانات السند ناقصة.")
        Dim isCreate = draft.FinancialTxnID <= 0
        If isCreate AndAlso Not rights.Create Then Return Refused("RIGHTS", "ليس لديك صلاحية إنشاء «سند مالي».")
        If Not isCreate AndAlso Not rights.EditDraft Then Return Refused("RIGHTS", "ليس لديك صلاحية تعديل «سند مالي» المعلّق.")
        If asApproved AndAlso Not rights.Approve Then Return Refused("RIGHTS", "ليس لديك صلاحية اعتماد «سند مالي»؛ احفظه معلّقًا ليعتمده من يملك الاعتماد.")
        Dim committed = False
        ' tokenLines keeps each party line's typed TreeID, so Finally can put it back on the
        ' caller's draft whether the save commits, is refused or throws.
        Dim tokenLines As New Dictionary(Of SilaFinancialTxnLine, Long)
        Try
            Using c As New SqlConnection(cs)
                c.Open()
                If Not TableExists(c, Nothing, "TblFinancialTxn") Then Return Refused("SCHEMA", "تحتاج قاعدة البيانات إلى تحديث لسند مالي؛ أعد تسجيل الدخول بعد تحديث البرنامج.")
                ' An idempotency check before any transaction: a create whose SaveToken already
                ' produced a voucher gets that voucher back as a success flagged AlreadySaved. The
                ' check is repeated under locks inside the transaction, because two identical
                ' submissions can both pass this one.
                If isCreate AndAlso draft.SaveToken <> Nothing Then
                    Dim existing = ExistingByToken(c, Nothing, draft.SaveToken)
                    If existing IsNot Nothing Then Return existing
                End If

                ' With pending party lines, the account classes are resolved
                ' here, outside the transaction; the plan is made inside it.
                Dim plan As Plan = Nothing
                ' Pending party lines carry a party and a control account in place of a final
                ' posting account, and that account is resolved inside the transaction, so
                ' planning waits until then. Without such lines the draft is planned at once on
                ' the open connection, outside any transaction.
                Dim pendingLines = draft.Lines.Where(Function(line) line IsNot Nothing AndAlso (line.PendingPartyID > 0 OrElse line.PendingControlTreeID > 0)).ToList()
                Dim pendingAccounts As Dictionary(Of Long, String) = Nothing
                If pendingLines.Count = 0 Then
                    Dim planResult = PlanDraft(c, cs, draft, userNo, sessionBranchId, rights, plan)
                    If planResult IsNot Nothing Then Return planResult
                Else
                    pendingAccounts = New Dictionary(Of Long, String)()
                    ' Classes are gathered for every line TreeID, every PendingControlTreeID and
                    ' the header, skipping ids of 0 or less. ResolveClassFor receives only the
                    ' connection string, not c or tx.
                    Dim accountIds = draft.Lines.Where(Function(line) line IsNot Nothing).SelectMany(Function(line) New Long() {line.TreeID, line.PendingControlTreeID}).Concat(New Long() {draft.HeaderTreeID}).Where(Function(id) id > 0).Distinct()
                    For Each accountId In accountIds
                        pendingAccounts(accountId) = SilaAccountClassService.ResolveClassFor(cs, accountId)
                    Next
                End If

                ' Serializable keeps the token lookup, the header locks and the line sums stable
                ' until commit.
                Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                    Try
                        Dim shiftRefusal As SilaFinancialTxnResult = Nothing
                        ' The shift check comes first, so a shift employee without an open shift
                        ' is refused before anything is written.
                        Dim shift = OpenShiftOf(c, tx, userNo, shiftRefusal)
                        If shiftRefusal IsNot Nothing Then
                            tx.Rollback()
                            Return shiftRefusal
                        End If
                        VelratoStoreRepository.DemandWritable(c, tx)
                        If pendingLines.Count > 0 Then
                            For Each line In pendingLines
                                ' Party and control account must both be set; a line holding only
                                ' one of them is refused.
                                If line.PendingPartyID <= 0 OrElse line.PendingControlTreeID <= 0 Then Return Refused("PARTY", "اختر الحساب المالي وبطاقة الأستاذ المساعد معًا.")
                                Dim account = VelratoPartyLinkService.ResolvePostingAccountWithin(c, tx, line.PendingPartyID, line.PendingControlTreeID, "", userNo)
                                ' A line that already carries a TreeID must still resolve to that
                                ' same posting account; a different result means the link changed
                                ' since it was chosen.
                                If line.TreeID > 0 AndAlso line.TreeID <> account Then Return Refused("PARTY", "تغيّر حساب الأستاذ المساعد؛ أعد اختياره.")
                                tokenLines(line) = line.TreeID
                                line.TreeID = account
                                ' The resolved posting account takes the class resolved earlier
                                ' for its control account, so ReadPlannedAccount can fall back on
                                ' it.
                                pendingAccounts(account) = pendingAccounts(line.PendingControlTreeID)
                            Next
                            Dim planWithin = PlanDraft(c, cs, draft, userNo, sessionBranchId, rights, plan, tx, pendingAccounts)
                            If planWithin IsNot Nothing Then Return planWithin
                        End If
                        ' Repeated inside the transaction, with HOLDLOCK on the book row, now that
                        ' the line ids hold the resolved posting accounts.
                        Dim headerBookRefusal = BookAccountRefusal(c, tx, draft.SheetID, draft.HeaderTreeID, draft.Lines.Where(Function(line) line IsNot Nothing).Select(Function(line) line.TreeID), rights.OverrideBookAccountGroup)
                        If headerBookRefusal IsNot Nothing Then
                            tx.Rollback()
                            Return headerBookRefusal
                        End If
                        Dim result As SilaFinancialTxnResult
                        If isCreate Then
                            ' Second token check, under UPDLOCK and HOLDLOCK in ExistingByToken. A
                            ' parallel save with the same token waits here and then finds the
                            ' first voucher instead of inserting a duplicate.
                            Dim existing = If(draft.SaveToken = Nothing, Nothing, ExistingByToken(c, tx, draft.SaveToken))
                            If existing IsNot Nothing Then
                                tx.Rollback()
                                Return existing
                            End If
                            ' Create reserves a number and inserts the voucher, entry and lines.
                            ' Edit replaces a pending voucher and can refuse it as missing, locked
                            ' or already approved.
                            result = InsertDocument(c, tx, draft, plan, userNo, shift)
                        Else
                            result = ReplacePending(c, tx, draft, plan, userNo)
                            If Not result.Succeeded Then
                                tx.Rollback()
                                Return result
                            End If
                        End If
                        ' Approval runs in the same transaction, so a refused approval also rolls
                        ' back the insert or replacement; nothing is left saved as pending in that
                        ' case.
                        If asApproved Then
                            Dim approved = ApproveWithin(c, tx, plan.Sheet, result.FinancialTxnID, userNo, shift, rights.OverrideBookAccountGroup)
                            If Not approved.Succeeded Then
                                tx.Rollback()
                                Return approved
                            End If
                            result.IsPending = False
                        End If
                        ' committed is set before Commit, so an exception thrown by Commit itself
                        ' reaches Failure as COMMIT_UNKNOWN: the server may have committed even
                        ' though the client saw an error.
                        committed = True
                        tx.Commit()
                        result.Message = "«سند مالي» رقم " & result.DocumentNo & If(result.IsPending, " حُفظ معلّقًا (بلا أثر على الأرصدة).", " حُفظ واعتُمد.")
                        ' History is written after the commit and outside the transaction. History
                        ' swallows its own errors, so it cannot undo a save.
                        If writeHistory Then History(plan.Sheet, result, If(isCreate, If(asApproved, "حفظ واعتماد سند مالي", "حفظ سند مالي معلّق"), If(asApproved, "تعديل واعتماد سند مالي", "تعديل سند مالي معلّق")))
                        Return result
                    Catch
                        If Not committed Then
                            Try
                                ' SqlTransaction.Connection is Nothing once the transaction has
                                ' completed, and the guard then skips Rollback. Any Rollback error
                                ' is swallowed so that the original exception is the one rethrown.
                                If tx.Connection IsNot Nothing Then tx.Rollback()
                            Catch
                            End Try
                        End If
                        Throw
                    End Try
                End Using
            End Using
        Catch ex As Exception
            ' Every exception ends here as a failed result instead of propagating, including error
            ' 51420 raised when the number lock times out.
            Return Failure(ex, committed)
        Finally
            ' Puts the typed TreeIDs back on the caller's line objects, which the resolution step
            ' changed in place.
            For Each line In tokenLines
                line.Key.TreeID = line.Value
            Next
        End Try
    End Function

    ' After the commit an error leaves the outcome unknown; before it, the
    ' error becomes the refusal.
    Private Shared Function Failure(ex As Exception, committed As Boolean) As SilaFinancialTxnResult
        ' Before the commit, code and text come from SilaAccountTransactionService.ErrorCode and
        ' ErrorMessage. The message's word for line is swapped for the word for voucher, so the
        ' text refers to the whole document.
        If committed Then Return Refused("COMMIT_UNKNOWN", "لم يصل تأكيد الحفظ وقد يكون السند حُفظ؛ أعد فتحه قبل المحاولة مرة أخرى.")
        Return Refused(SilaAccountTransactionService.ErrorCode(ex), SilaAccountTransactionService.ErrorMessage(ex).Replace("السطر", "السند"))
    End Function

    ' A re-submission with the same save token returns the document already
    ' saved under it instead of a second one.
    Private Shared Function ExistingByToken(c As SqlConnection, tx As SqlTransaction, token As Guid) As SilaFinancialTxnResult
        ' UPDLOCK and HOLDLOCK hold the token's key range even when no row matches, so a second
        ' transaction looking up the same token blocks until the first commits or rolls back. The
        ' result reports the pending and locked state as stored, not the state the new call asked
        ' for.
        Dim dt = Table(c, tx, "SELECT TOP(1) f.FinancialTxnID, f.DocumentType, f.QaidID, f.DocumentNo, f.DocumentWait, ISNULL(n.QaidDon,0) AS QaidDon FROM dbo.TblFinancialTxn f WITH(UPDLOCK,HOLDLOCK) LEFT JOIN dbo.TblQaidNo n ON n.QaidID=f.QaidID WHERE f.SaveToken=@t", "@t", token)
        If dt.Rows.Count = 0 Then Return Nothing
        Dim row = dt.Rows(0)
        Return New SilaFinancialTxnResult With {.Succeeded = True, .AlreadySaved = True, .Code = "ALREADY", .FinancialTxnID = Num(row("FinancialTxnID")), .SheetID = Num(row("DocumentType")), .QaidID = Num(row("QaidID")), .DocumentNo = Txt(row("DocumentNo")), .IsPending = (Num(row("DocumentWait")) = 1), .IsLocked = (Num(row("QaidDon")) <> 0), .Message = "هذا السند حُفظ من قبل؛ أُعيد السند نفسه رقم " & Txt(row("DocumentNo")) & " دون تكرار."}
    End Function

    ''' <summary>
    ''' Creates a pending voucher. It reserves an id in the book's numbering table, derives the
    ''' document number, then writes the TblQaidNo entry header with DocumentWait 1, the
    ''' TblFinancialTxn row keyed by the reserved id and linked to the entry's QaidID, and finally
    ''' the lines. Nothing here touches balances; approval is a separate step.
    ''' </summary>
    Private Shared Function InsertDocument(c As SqlConnection, tx As SqlTransaction, draft As SilaFinancialTxnDraft, plan As Plan, userNo As Long, shift As Long) As SilaFinancialTxnResult
        Dim sheetId = Num(plan.Sheet("SheetID"))
        ' An exclusive app lock per book, owned by the transaction and waited on for up to 20
        ' seconds, makes number assignment in one book run one save at a time, so two saves cannot
        ' read the same last number. A negative sp_getapplock result (timeout, deadlock or error)
        ' raises error 51420, which Save turns into a refusal.
        Run(c, tx, "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@res,@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=20000; IF @r<0 THROW 51420,'WEB_DOCUMENT_NUMBER_BUSY',1;",
                 "@res", "Velrato:WebDocNo:" & sheetId.ToString(Globalization.CultureInfo.InvariantCulture))

        ' The numbering table row exists only to draw the next identity. That identity becomes the
        ' voucher's FinancialTxnID and the entry's DocumentID.
        Dim financialTxnId = Num(InsertRow(c, tx, plan.NumberTable, New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {{"SaveUser", userNo}}, "FinancialTxnID"))
        Dim documentNo = GetNextDocumentNo(c, tx, sheetId, financialTxnId)
        ' An empty number falls back to the identity as text, e.g. id 42 gives "42".
        If documentNo = "" Then documentNo = financialTxnId.ToString(Globalization.CultureInfo.InvariantCulture)
        Dim saveAt = DateTime.Now
        Dim saveTime = saveAt.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        ' Without a note, the entry note is the book name followed by the document number.
        Dim qaidNote = If(plan.Note = "", plan.SheetName & " رقم: " & documentNo, plan.Note)

        ' TblQaidNo receives SaveTime as "HH:mm:ss" text, while TblFinancialTxn receives a
        ' TimeSpan below; both come from the same moment.
        Dim qaid As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"DocumentNo", documentNo}, {"DocumentType", sheetId}, {"DocumentID", financialTxnId},
            {"DocumentDate", plan.DocumentDate}, {"QaidDate", plan.DocumentDate}, {"QaidNote", qaidNote},
            {"SaveDate", saveAt.Date}, {"SaveTime", saveTime}, {"SaveUser", userNo},
            {"DocumentWait", 1}, {"Del", 0}, {"QaidDon", 0}, {"IsQaidLast", 0}, {"ShiftID", shift}
        }
        If draft.BranchID > 0 Then qaid("BranchID") = draft.BranchID
        qaid("DocumentClassification") = CByte(SilaDocumentClassification.Parse(CInt(draft.DocumentClassification.GetValueOrDefault())))
        ' A non-zero classification needs the column on TblFinancialTxn. The exception rolls back
        ' the number reservation and every other write of this save.
        If CByte(draft.DocumentClassification.GetValueOrDefault()) <> 0 AndAlso Not ColumnExists(c, tx, "TblFinancialTxn", "DocumentClassification") Then
            Throw New InvalidOperationException("حدّث حماية المستندات قبل اختيار السرية.")
        End If
        Dim qaidId = Num(InsertRow(c, tx, "TblQaidNo", qaid, "QaidID"))
        ' With an empty output column nothing is returned here, and FinancialTxnID is written
        ' explicitly from the reserved identity. Keys for optional columns, such as the reminder
        ' and classification fields, are dropped where the database lacks them.
        InsertRow(c, tx, "TblFinancialTxn", New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
            {"DocumentClassification", CByte(draft.DocumentClassification.GetValueOrDefault())},
            {"FinancialTxnID", financialTxnId}, {"DocumentType", sheetId}, {"DocumentNo", documentNo},
            {"DocumentDate", plan.DocumentDate}, {"HeaderTreeID", draft.HeaderTreeID},
            {"HeaderTreeCostID", Math.Max(0, draft.HeaderTreeCostID)}, {"CurrID", plan.CurrID}, {"CurrSarf", plan.Rate}, {"Note", plan.Note}, {"QaidID", qaidId},
            {"BranchID", If(draft.BranchID > 0, CType(draft.BranchID, Object), DBNull.Value)},
            {"ProjectID", If(draft.ProjectID > 0, CType(draft.ProjectID, Object), DBNull.Value)},
            {"ProjectItemID", If(draft.ProjectID > 0 AndAlso draft.ProjectItemID > 0, CType(draft.ProjectItemID, Object), DBNull.Value)},
            {"ShiftID", shift},
            {"DocumentWait", 1}, {"SaveToken", If(draft.SaveToken = Nothing, CType(DBNull.Value, Object), draft.SaveToken)},
            {"ReminderDate", ReminderDateOf(draft)}, {"ReminderTime", ReminderTimeOf(draft)}, {"ReminderNote", ReminderNoteOf(draft)},
            {"ReminderLeadMinutes", ReminderLeadOf(draft)},
            {"SaveUser", userNo}, {"SaveDate", saveAt.Date}, {"SaveTime", saveAt.TimeOfDay}, {"Del", 0}
        }, "")
        InsertLines(c, tx, plan, qaidId, sheetId, financialTxnId, draft.BranchID)
        Return New SilaFinancialTxnResult With {.Succeeded = True, .FinancialTxnID = financialTxnId, .SheetID = sheetId, .QaidID = qaidId, .DocumentNo = documentNo, .IsPending = True}
    End Function

    ''' <summary>
    ''' Writes one TblQaid row per planned line, each pending (DocumentWait 1) and carrying the
    ''' voucher's currency and rate, with a single non-zero side in both currencies. Project columns
    ''' are set only for a positive project, and the item only together with it. A zero branch
    ''' leaves BranchID unset.
    ''' </summary>
    Private Shared Sub InsertLines(c As SqlConnection, tx As SqlTransaction, plan As Plan, qaidId As Long, sheetId As Long, documentId As Long, branchId As Long)
        For Each line In plan.Lines
            Dim qaid As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                {"QaidID", qaidId}, {"DocumentType", sheetId}, {"DocumentID", documentId},
                {"TreeID", line.TreeID}, {"TreeCostID", line.CostCenterID},
                {"Currma", line.CurrMa}, {"Currda", line.CurrDa}, {"ma", line.Ma}, {"da", line.Da},
                {"DocumentWait", 1}, {"Note", line.Note}, {"CurrID", plan.CurrID}, {"CurrSarf", plan.Rate},
                {"Del", 0}, {"GarmetraAmalID", 0}, {"GarmetraAmalHarakaType", 0}
            }
            If line.ProjectID > 0 Then
                qaid("ProjectID") = line.ProjectID
                If line.ProjectItemID > 0 Then qaid("ProjectItemID") = line.ProjectItemID
            End If
            If branchId > 0 Then qaid("BranchID") = branchId
            InsertRow(c, tx, "TblQaid", qaid, "")
        Next
    End Sub

    ''' <summary>
    ''' Overwrites a pending, unlocked voucher in place: voucher fields, reminder, entry header and
    ''' lines. Document number, SaveToken, ShiftID and QaidID stay as they were. A zero branch,
    ''' project or item is stored as NULL through NULLIF, and so is an item without a project.
    ''' </summary>
    Private Shared Function ReplacePending(c As SqlConnection, tx As SqlTransaction, draft As SilaFinancialTxnDraft, plan As Plan, userNo As Long) As SilaFinancialTxnResult
        Dim sheetId = Num(plan.Sheet("SheetID"))
        Dim header = ReadHeader(c, tx, sheetId, draft.FinancialTxnID)
        If header Is Nothing Then Return Refused("NOT_FOUND", "السند غير موجود أو حُذف.")
        ' The lock is checked before the approval state, so a locked approved voucher reports
        ' LOCKED.
        If Num(header("QaidDon")) <> 0 Then Return Refused("LOCKED", "السند مقفل؛ افتح القفل أولًا لمن يملك ذلك.")
        If Num(header("DocumentWait")) <> 1 Then Return Refused("APPROVED", "السند معتمد؛ ألغِ اعتماده أولًا ثم عدّله.")
        Dim qaidId = Num(header("QaidID"))
        Dim nowDate = DateTime.Now
        Dim nowTime = nowDate.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)

        Run(c, tx, "UPDATE dbo.TblFinancialTxn SET DocumentDate=@d,HeaderTreeID=@h,HeaderTreeCostID=@hc,CurrID=@cur,CurrSarf=@rate,Note=@note,BranchID=NULLIF(@b,0),ProjectID=NULLIF(@p,0),ProjectItemID=NULLIF(@pi,0),EditUser=@u,EditDate=@ed,EditTime=@et WHERE DocumentType=@s AND FinancialTxnID=@id AND Del=0",
            "@d", plan.DocumentDate, "@h", draft.HeaderTreeID, "@hc", Math.Max(0, draft.HeaderTreeCostID), "@cur", plan.CurrID, "@rate", plan.Rate, "@note", plan.Note, "@b", Math.Max(0, draft.BranchID), "@p", Math.Max(0, draft.ProjectID), "@pi", If(draft.ProjectID > 0, Math.Max(0, draft.ProjectItemID), 0), "@u", userNo, "@ed", nowDate.Date, "@et", nowDate.TimeOfDay, "@s", sheetId, "@id", draft.FinancialTxnID)
        ' A changed reminder date or time clears the opened mark so the
        ' reminder shows again.
        If ColumnExists(c, tx, "TblFinancialTxn", "ReminderLeadMinutes") Then
            ' Old and new values are compared as text (ISO date, hh:mm:ss time), so NULL on either
            ' side counts as empty, and a change from no reminder to one also clears the mark. The
            ' whole block is skipped on databases without ReminderLeadMinutes.
            Run(c, tx, "UPDATE dbo.TblFinancialTxn SET ReminderOpenedDate=CASE WHEN ISNULL(CONVERT(nvarchar(30),ReminderDate,126),N'')<>ISNULL(CONVERT(nvarchar(30),CONVERT(date,@rd),126),N'') OR ISNULL(CONVERT(nvarchar(8),ReminderTime,108),N'')<>ISNULL(CONVERT(nvarchar(8),CONVERT(time(0),@rt),108),N'') THEN NULL ELSE ReminderOpenedDate END, ReminderDate=@rd,ReminderTime=@rt,ReminderNote=@rn,ReminderLeadMinutes=@rl WHERE DocumentType=@s AND FinancialTxnID=@id AND Del=0",
                "@rd", ReminderDateOf(draft), "@rt", ReminderTimeOf(draft), "@rn", ReminderNoteOf(draft), "@rl", ReminderLeadOf(draft), "@s", sheetId, "@id", draft.FinancialTxnID)
        End If
        Dim qaidNote = If(plan.Note = "", plan.SheetName & " رقم: " & Txt(header("DocumentNo")), plan.Note)
        Run(c, tx, "UPDATE dbo.TblQaidNo SET DocumentDate=@d,QaidNote=@note,EditUser=@u,EditDate=@ed,EditTime=@et WHERE QaidID=@q", "@d", plan.DocumentDate, "@note", qaidNote, "@u", userNo, "@ed", nowDate.Date, "@et", nowTime, "@q", qaidId)
        ' QaidDate and BranchID are optional on TblQaidNo, so each is updated only when its column
        ' exists.
        If ColumnExists(c, tx, "TblQaidNo", "QaidDate") Then Run(c, tx, "UPDATE dbo.TblQaidNo SET QaidDate=@d WHERE QaidID=@q", "@d", plan.DocumentDate, "@q", qaidId)
        If ColumnExists(c, tx, "TblQaidNo", "BranchID") Then
            Run(c, tx, "UPDATE dbo.TblQaidNo SET BranchID=NULLIF(@b,0) WHERE QaidID=@q", "@b", Math.Max(0, draft.BranchID), "@q", qaidId)
        End If
        ' A classification without a value leaves the stored level unchanged. A non-zero level on
        ' a database missing either column throws, while level 0 is then ignored.
        If draft.DocumentClassification.HasValue Then
            Dim classification = CByte(SilaDocumentClassification.Parse(CInt(draft.DocumentClassification.Value)))
            If Not ColumnExists(c, tx, "TblFinancialTxn", "DocumentClassification") OrElse Not ColumnExists(c, tx, "TblQaidNo", "DocumentClassification") Then
                If classification <> 0 Then Throw New InvalidOperationException("حدّث حماية المستندات قبل اختيار السرية.")
            Else
                Run(c, tx, "UPDATE dbo.TblFinancialTxn SET DocumentClassification=@level WHERE DocumentType=@s AND FinancialTxnID=@id; UPDATE dbo.TblQaidNo SET DocumentClassification=@level WHERE QaidID=@q;",
                    "@level", classification, "@s", sheetId, "@id", draft.FinancialTxnID, "@q", qaidId)
            End If
        End If

        ' The lines are replaced wholesale (not soft-deleted).
        Run(c, tx, "DELETE FROM dbo.TblQaid WHERE QaidID=@q", "@q", qaidId)
        ' Reinsertion goes through the same InsertLines as create, so the new rows are pending.
        ' Rows on the header account are regenerated from the new totals.
        InsertLines(c, tx, plan, qaidId, sheetId, draft.FinancialTxnID, draft.BranchID)
        Return New SilaFinancialTxnResult With {.Succeeded = True, .FinancialTxnID = draft.FinancialTxnID, .SheetID = sheetId, .QaidID = qaidId, .DocumentNo = Txt(header("DocumentNo")), .IsPending = True}
    End Function

    ' Cleared reminder parts are stored as SQL NULL; a time or lead without
    ' a reminder date is dropped.
    Private Shared Function ReminderDateOf(draft As SilaFinancialTxnDraft) As Object
        ' Years before 2000 count as no reminder, which also covers DateTime.MinValue.
        If draft Is Nothing OrElse Not draft.ReminderDate.HasValue OrElse draft.ReminderDate.Value.Year < 2000 Then Return DBNull.Value
        Return draft.ReminderDate.Value.Date
    End Function

    Private Shared Function ReminderTimeOf(draft As SilaFinancialTxnDraft) As Object
        ' Seconds are cut, so 09:30:45 is stored as 09:30:00. A zero or negative time counts as
        ' none.
        If draft Is Nothing OrElse Not draft.ReminderDate.HasValue OrElse Not draft.ReminderTime.HasValue OrElse draft.ReminderTime.Value <= TimeSpan.Zero Then Return DBNull.Value
        Dim value = draft.ReminderTime.Value
        Return New TimeSpan(value.Hours, value.Minutes, 0)
    End Function

    Private Shared Function ReminderNoteOf(draft As SilaFinancialTxnDraft) As Object
        ' A note that is empty or only whitespace is stored as NULL.
        Dim note = If(draft Is Nothing OrElse draft.ReminderNote Is Nothing, "", draft.ReminderNote.Trim())
        Return If(note = "", CType(DBNull.Value, Object), note)
    End Function

    Private Shared Function ReminderLeadOf(draft As SilaFinancialTxnDraft) As Object
        ' A lead of 0 is kept; only a missing or negative lead becomes NULL.
        If draft Is Nothing OrElse Not draft.ReminderDate.HasValue OrElse Not draft.ReminderLeadMinutes.HasValue OrElse draft.ReminderLeadMinutes.Value < 0 Then Return DBNull.Value
        Return draft.ReminderLeadMinutes.Value
    End Function

    Private Shared Function ReadHeader(c As SqlConnection, tx As SqlTransaction, sheetId As Long, financialTxnId As Long) As DataRow
        ' Locks the voucher row and its entry header with UPDLOCK and HOLDLOCK, so no other
        ' transaction can change or approve them until this one ends. Deleted vouchers (Del other
        ' than 0) are excluded and give Nothing, as does anything but exactly one match. QaidDon
        ' and QaidDel read as 0 when the entry row is missing.
        Dim dt = Table(c, tx, "SELECT f.*, ISNULL(n.QaidDon,0) AS QaidDon, ISNULL(n.Del,0) AS QaidDel FROM dbo.TblFinancialTxn f WITH(UPDLOCK,HOLDLOCK) LEFT JOIN dbo.TblQaidNo n WITH(UPDLOCK,HOLDLOCK) ON n.QaidID=f.QaidID WHERE f.DocumentType=@s AND f.FinancialTxnID=@id AND f.Del=0", "@s", sheetId, "@id", financialTxnId)
        Return If(dt.Rows.Count = 1, dt.Rows(0), Nothing)
    End Function

    ' Locks, validates and approves one document inside a transaction: book
    ' account checks, balance check, shift stamping, the shared posting state,
    ' then the balance and currency refresh.
    Private Shared Function ApproveWithin(c As SqlConnection, tx As SqlTransaction, sheet As DataRow, financialTxnId As Long, userNo As Long, shift As Long, canOverrideBookGroup As Boolean) As SilaFinancialTxnResult
        Dim sheetId = Num(sheet("SheetID"))
        Dim header = ReadHeader(c, tx, sheetId, financialTxnId)
        If header Is Nothing Then Return Refused("NOT_FOUND", "السند غير موجود أو حُذف.")
        If Num(header("QaidDon")) <> 0 Then Return Refused("LOCKED", "السند مقفل؛ افتح القفل أولًا.")
        If Num(header("DocumentWait")) <> 1 Then Return Refused("APPROVED", "السند معتمد من قبل.")
        Dim qaidId = Num(header("QaidID"))

        ' Line accounts other than the header are read back from the stored rows, so approval
        ' checks the book rules against what was saved, not against what a form sends.
        Dim accounts = Table(c, tx, "SELECT DISTINCT TreeID FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@q AND ISNULL(Del,0)<>1 AND TreeID<>@h", "@q", qaidId, "@h", Num(header("HeaderTreeID")))
        Dim bookGroupRefusal = BookAccountRefusal(c, tx, sheetId, Num(header("HeaderTreeID")), accounts.Rows.Cast(Of DataRow)().Select(Function(r) Num(r("TreeID"))), canOverrideBookGroup)
        If bookGroupRefusal IsNot Nothing Then Return bookGroupRefusal
        Dim totals = Table(c, tx, "SELECT COUNT(*) N,ISNULL(SUM(ma),0) Ma,ISNULL(SUM(da),0) Da,ISNULL(SUM(Currma),0) CMa,ISNULL(SUM(Currda),0) CDa FROM dbo.TblQaid WITH(UPDLOCK,HOLDLOCK) WHERE QaidID=@q AND ISNULL(Del,0)<>1", "@q", qaidId).Rows(0)
        ' At least two live rows are needed: one line and its derived header row.
        If Num(totals("N")) < 2 Then Return Refused("LINES", "لا يُعتمد سند بلا أسطر.")
        ' Debits must equal credits in both base and document currency. The rows are locked, so
        ' the sums cannot change before posting.
        If Dec(totals("Ma")) <> Dec(totals("Da")) OrElse Dec(totals("CMa")) <> Dec(totals("CDa")) Then Return Refused("NOT_BALANCED", "القيد غير متوازن؛ لم يُعتمد السند.")

        ' Both headers take the approving user's shift only where none is stored, so a voucher
        ' saved under another shift keeps that shift.
        If shift > 0 Then
            ' The approving user's shift is stamped where none is set yet.
            Run(c, tx, "UPDATE dbo.TblQaidNo SET ShiftID=@sh WHERE QaidID=@q AND ISNULL(ShiftID,0)=0", "@sh", shift, "@q", qaidId)
            Run(c, tx, "UPDATE dbo.TblFinancialTxn SET ShiftID=@sh WHERE DocumentType=@s AND FinancialTxnID=@id AND ShiftID=0", "@sh", shift, "@s", sheetId, "@id", financialTxnId)
        End If

        ' SetPostingStateWithin takes the target DocumentWait value (0 here, 1 when unapproving)
        ' and returns an empty code on success. NO_PERSISTED_LINES maps to the LINES refusal; any
        ' other code maps to CHANGED with the code shown.
        Dim postStateCode = SilaQaidDocumentCommandService.SetPostingStateWithin(c, tx, qaidId, sheetId, 0, userNo)
        If postStateCode = "NO_PERSISTED_LINES" Then Return Refused("LINES", "لا يُعتمد سند بلا أسطر.")
        If postStateCode <> "" Then Return Refused("CHANGED", "تغيّر السند أثناء الاعتماد (" & postStateCode & ")؛ لم يُعتمد. أعد فتحه.")
        Dim now = DateTime.Now
        ' The voucher's DocumentWait is set to 0 only after the entry's posting state has changed.
        Run(c, tx, "UPDATE dbo.TblFinancialTxn SET DocumentWait=0,EditUser=@u,EditDate=@d,EditTime=@t WHERE DocumentType=@s AND FinancialTxnID=@id", "@u", userNo, "@d", now.Date, "@t", now.TimeOfDay, "@s", sheetId, "@id", financialTxnId)
        ' The balance journals are refreshed only on a company without the
        ' heavy-data flag.
        If Not SkipBalances(c, tx) Then SilaInventoryAtomicOperations.RefreshJournal(qaidId, c, tx)
        ' Uses the header row read before the update; only CurrID is taken from it.
        RecalculateCurrency(c, tx, header)
        Return New SilaFinancialTxnResult With {.Succeeded = True, .FinancialTxnID = financialTxnId, .SheetID = sheetId, .QaidID = qaidId, .DocumentNo = Txt(header("DocumentNo")), .IsPending = False}
    End Function

    ''' <summary>
    ''' Runs for any positive CurrID against the base currency, base currency included. A CurrID of
    ''' 0 skips it.
    ''' </summary>
    Private Shared Sub RecalculateCurrency(c As SqlConnection, tx As SqlTransaction, header As DataRow)
        Dim currency = CInt(Num(header("CurrID")))
        If currency > 0 Then SilaReceiptEntryService.RecalculateCurrencyCost(c, tx, currency, CInt(SilaAccountTransactionService.BaseCurrencyId(c, tx)))
    End Sub

#End Region

#Region "DocumentLifecycle"

    ''' <summary>
    ''' Public approve with rights from ForMutation. The Friend overload refuses unless both Access
    ''' and Approve hold.
    ''' </summary>
    Public Shared Function Approve(cs As String, sheetId As Long, financialTxnId As Long, userNo As Long) As SilaFinancialTxnResult
        Return Approve(cs, sheetId, financialTxnId, userNo, SilaFinancialTxnRights.ForMutation(cs, userNo))
    End Function

    Friend Shared Function Approve(cs As String, sheetId As Long, financialTxnId As Long, userNo As Long, rights As SilaFinancialTxnRights) As SilaFinancialTxnResult
        If rights Is Nothing OrElse Not rights.Access OrElse Not rights.Approve Then Return Refused("RIGHTS", "ليس لديك صلاحية اعتماد «سند مالي».")
        ' RunAction supplies the transaction and the book row. The lambda checks the approving
        ' user's shift, delegates to ApproveWithin and replaces the message on success.
        Return RunAction(cs, sheetId, financialTxnId, userNo, "اعتماد سند مالي",
            Function(c, tx, sheet)
                Dim shiftRefusal As SilaFinancialTxnResult = Nothing
                Dim shift = OpenShiftOf(c, tx, userNo, shiftRefusal)
                If shiftRefusal IsNot Nothing Then Return shiftRefusal
                Dim result = ApproveWithin(c, tx, sheet, financialTxnId, userNo, shift, rights.OverrideBookAccountGroup)
                If result.Succeeded Then result.Message = "اعتُمد «سند مالي» رقم " & result.DocumentNo & "."
                Return result
            End Function)
    End Function

    ''' <summary>Approves a pending document inside the caller's open
    ''' connection and transaction through ApproveWithin, so the approval
    ''' commits or rolls back together with the caller's work.</summary>
    Friend Shared Function ApproveInTransaction(c As SqlConnection, tx As SqlTransaction, sheetId As Long, financialTxnId As Long, userNo As Long, rights As SilaFinancialTxnRights) As SilaFinancialTxnResult
        ' The connection must be open and tx must belong to it, otherwise ArgumentException is
        ' thrown. A refusal returns without rolling back, leaving that to the caller.
        If rights Is Nothing OrElse Not rights.Access OrElse Not rights.Approve Then Return Refused("RIGHTS", "ليس لديك صلاحية اعتماد «سند مالي».")
        If c Is Nothing OrElse tx Is Nothing OrElse c.State <> ConnectionState.Open OrElse Not Object.ReferenceEquals(tx.Connection, c) Then
            Throw New ArgumentException("Approval requires the caller's open connection and transaction.")
        End If
        ' Raises the isolation level of the caller's session for the statements that follow, so
        ' the reads in ApproveWithin lock as they do under Save.
        Run(c, tx, "SET TRANSACTION ISOLATION LEVEL SERIALIZABLE")
        If Not TableExists(c, tx, "TblFinancialTxn") Then Return Refused("SCHEMA", "تحتاج قاعدة البيانات إلى تحديث لسند مالي؛ أعد تسجيل الدخول بعد تحديث البرنامج.")
        Dim sheet = Table(c, tx, "SELECT SheetID, ISNULL(SheetName,N'') AS SheetName FROM dbo.TblSheet WHERE SheetID=@s AND DocumentType=@k AND ISNULL(Del,0)<>1", "@s", sheetId, "@k", DocumentKind)
        If sheet.Rows.Count <> 1 Then Return Refused("BOOK", "الدفتر ليس دفتر سند مالي.")
        VelratoStoreRepository.DemandWritable(c, tx)
        Dim shiftRefusal As SilaFinancialTxnResult = Nothing
        Dim shift = OpenShiftOf(c, tx, userNo, shiftRefusal)
        If shiftRefusal IsNot Nothing Then Return shiftRefusal
        Dim result = ApproveWithin(c, tx, sheet.Rows(0), financialTxnId, userNo, shift, rights.OverrideBookAccountGroup)
        If result.Succeeded Then result.Message = "اعتُمد «سند مالي» رقم " & result.DocumentNo & "."
        Return result
    End Function

    ''' <summary>
    ''' Rights here come from FromCurrentSession, whereas Save and Approve use ForMutation for the
    ''' given user.
    ''' </summary>
    Public Shared Function Unapprove(cs As String, sheetId As Long, financialTxnId As Long, userNo As Long) As SilaFinancialTxnResult
        Return Unapprove(cs, sheetId, financialTxnId, userNo, SilaFinancialTxnRights.FromCurrentSession())
    End Function

    Friend Shared Function Unapprove(cs As String, sheetId As Long, financialTxnId As Long, userNo As Long, rights As SilaFinancialTxnRights, Optional writeHistory As Boolean = True) As SilaFinancialTxnResult
        If rights Is Nothing OrElse Not rights.Access OrElse Not rights.Cancel Then Return Refused("RIGHTS", "ليس لديك صلاحية إلغاء اعتماد «سند مالي».")
        Return RunAction(cs, sheetId, financialTxnId, userNo, "إلغاء اعتماد سند مالي",
            Function(c, tx, sheet)
                Dim header = ReadHeader(c, tx, sheetId, financialTxnId)
                If header Is Nothing Then Return Refused("NOT_FOUND", "السند غير موجود أو حُذف.")
                If Num(header("QaidDon")) <> 0 Then Return Refused("LOCKED", "السند مقفل؛ افتح القفل أولًا.")
                If Num(header("DocumentWait")) = 1 Then Return Refused("PENDING", "السند معلّق أصلًا.")
                Dim qaidId = Num(header("QaidID"))
                ' The entry goes back to DocumentWait 1 first. A non-empty code aborts before the
                ' voucher row changes, and RunAction then rolls back.
                Dim postStateCode = SilaQaidDocumentCommandService.SetPostingStateWithin(c, tx, qaidId, sheetId, 1, userNo)
                If postStateCode <> "" Then Return Refused("CHANGED", "تغيّر السند أثناء إلغاء الاعتماد (" & postStateCode & ")؛ أعد فتحه.")
                Dim now = DateTime.Now
                Run(c, tx, "UPDATE dbo.TblFinancialTxn SET DocumentWait=1,EditUser=@u,EditDate=@d,EditTime=@t WHERE DocumentType=@s AND FinancialTxnID=@id", "@u", userNo, "@d", now.Date, "@t", now.TimeOfDay, "@s", sheetId, "@id", financialTxnId)
                ' The same journal refresh and currency recalculation as approval follow, subject
                ' to the same SkipBalances flag.
                If Not SkipBalances(c, tx) Then SilaInventoryAtomicOperations.RefreshJournal(qaidId, c, tx)
                RecalculateCurrency(c, tx, header)
                Return New SilaFinancialTxnResult With {.Succeeded = True, .FinancialTxnID = financialTxnId, .SheetID = sheetId, .QaidID = qaidId, .DocumentNo = Txt(header("DocumentNo")), .IsPending = True, .Message = "أُلغي اعتماد «سند مالي» رقم " & Txt(header("DocumentNo")) & " وعاد معلّقًا."}
            End Function,
            writeHistory)
    End Function

    Public Shared Function Lock(cs As String, sheetId As Long, financialTxnId As Long, userNo As Long) As SilaFinancialTxnResult
        Return SetLock(cs, sheetId, financialTxnId, userNo, True, SilaFinancialTxnRights.FromCurrentSession())
    End Function

    Public Shared Function Unlock(cs As String, sheetId As Long, financialTxnId As Long, userNo As Long) As SilaFinancialTxnResult
        Return SetLock(cs, sheetId, financialTxnId, userNo, False, SilaFinancialTxnRights.FromCurrentSession())
    End Function

    ''' <summary>
    ''' Lock state lives only in TblQaidNo.QaidDon (1 locked, 0 open); the voucher row receives only
    ''' edit stamps. Asking for the state already in place is refused as STATE. Locking touches no
    ''' balances and applies to pending and approved vouchers alike.
    ''' </summary>
    Friend Shared Function SetLock(cs As String, sheetId As Long, financialTxnId As Long, userNo As Long, locked As Boolean, rights As SilaFinancialTxnRights, Optional writeHistory As Boolean = True) As SilaFinancialTxnResult
        If rights Is Nothing OrElse Not rights.Access OrElse (locked AndAlso Not rights.Lock) OrElse (Not locked AndAlso Not rights.Unlock) Then Return Refused("RIGHTS", If(locked, "ليس لديك صلاحية قفل «سند مالي».", "ليس لديك صلاحية فتح قفل «سند مالي»."))
        Return RunAction(cs, sheetId, financialTxnId, userNo, If(locked, "قفل سند مالي", "فتح قفل سند مالي"),
            Function(c, tx, sheet)
                Dim header = ReadHeader(c, tx, sheetId, financialTxnId)
                If header Is Nothing Then Return Refused("NOT_FOUND", "السند غير موجود أو حُذف.")
                If (Num(header("QaidDon")) <> 0) = locked Then Return Refused("STATE", If(locked, "السند مقفل من قبل.", "السند غير مقفل."))
                Dim now = DateTime.Now
                Run(c, tx, "UPDATE dbo.TblQaidNo SET QaidDon=@v WHERE QaidID=@q", "@v", If(locked, 1, 0), "@q", Num(header("QaidID")))
                Run(c, tx, "UPDATE dbo.TblFinancialTxn SET EditUser=@u,EditDate=@d,EditTime=@t WHERE DocumentType=@s AND FinancialTxnID=@id", "@u", userNo, "@d", now.Date, "@t", now.TimeOfDay, "@s", sheetId, "@id", financialTxnId)
                Return New SilaFinancialTxnResult With {.Succeeded = True, .FinancialTxnID = financialTxnId, .SheetID = sheetId, .QaidID = Num(header("QaidID")), .DocumentNo = Txt(header("DocumentNo")), .IsPending = (Num(header("DocumentWait")) = 1), .IsLocked = locked, .Message = If(locked, "قُفل «سند مالي» رقم ", "فُتح قفل «سند مالي» رقم ") & Txt(header("DocumentNo")) & "."}
            End Function,
            writeHistory)
    End Function

    Public Shared Function Delete(cs As String, sheetId As Long, financialTxnId As Long, userNo As Long) As SilaFinancialTxnResult
        Return Delete(cs, sheetId, financialTxnId, userNo, SilaFinancialTxnRights.FromCurrentSession())
    End Function

    ''' <summary>
    ''' Soft-deletes the voucher (Del=1) and its entry through
    ''' SilaQaidDocumentCommandService.SoftDeleteWithin; rows are marked, not removed. A locked
    ''' voucher is refused. When SoftDeleteWithin reports a code, the refused result makes RunAction
    ''' roll back the Del=1 update already made.
    ''' </summary>
    Friend Shared Function Delete(cs As String, sheetId As Long, financialTxnId As Long, userNo As Long, rights As SilaFinancialTxnRights, Optional writeHistory As Boolean = True) As SilaFinancialTxnResult
        If rights Is Nothing OrElse Not rights.Access OrElse Not rights.Delete Then Return Refused("RIGHTS", "ليس لديك صلاحية حذف «سند مالي».")
        Return RunAction(cs, sheetId, financialTxnId, userNo, "حذف سند مالي",
            Function(c, tx, sheet)
                Dim header = ReadHeader(c, tx, sheetId, financialTxnId)
                If header Is Nothing Then Return Refused("NOT_FOUND", "السند غير موجود أو حُذف.")
                If Num(header("QaidDon")) <> 0 Then Return Refused("LOCKED", "السند مقفل ولا يُحذف؛ افتح القفل أولًا.")
                Dim qaidId = Num(header("QaidID"))
                ' wasPending is True when the stored DocumentWait is 0, i.e. when the entry was
                ' posted. Only then are journals and currency cost refreshed after deletion.
                Dim wasPending = (Num(header("DocumentWait")) = 0)
                Dim now = DateTime.Now
                Run(c, tx, "UPDATE dbo.TblFinancialTxn SET Del=1,DeleteUser=@u,DeleteDate=@d,DeleteTime=@t WHERE DocumentType=@s AND FinancialTxnID=@id AND Del=0", "@u", userNo, "@d", now.Date, "@t", now.TimeOfDay, "@s", sheetId, "@id", financialTxnId)
                If qaidId > 0 Then
                    Dim postStateCode = SilaQaidDocumentCommandService.SoftDeleteWithin(c, tx, qaidId)
                    If postStateCode <> "" Then Return Refused("CHANGED", "تغيّر السند أثناء الحذف (" & postStateCode & ")؛ أعد فتحه.")
                    Run(c, tx, "UPDATE dbo.TblQaidNo SET DeleteUser=@u,DeleteDate=@d,DeleteTime=@t WHERE QaidID=@q", "@u", userNo, "@d", now.Date, "@t", now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture), "@q", qaidId)
                    If wasPending Then
                        If Not SkipBalances(c, tx) Then SilaInventoryAtomicOperations.RefreshJournal(qaidId, c, tx)
                        RecalculateCurrency(c, tx, header)
                    End If
                End If
                ' IsPending is reported as True whatever the state was before deletion.
                Return New SilaFinancialTxnResult With {.Succeeded = True, .FinancialTxnID = financialTxnId, .SheetID = sheetId, .QaidID = qaidId, .DocumentNo = Txt(header("DocumentNo")), .IsPending = True, .Message = "حُذف «سند مالي» رقم " & Txt(header("DocumentNo")) & "."}
            End Function,
            writeHistory)
    End Function

    ''' <summary>The sheet is available (a financial voucher book) inside the
    ''' enclosing transaction; a refusal is reported through <paramref name="refusal"/>.</summary>
    Private Shared Function WithinSheet(c As SqlConnection, tx As SqlTransaction, sheetId As Long, ByRef refusal As SilaFinancialTxnResult) As Boolean
        ' Prechecks shared by the *Within methods, in this order: schema present, sheetId a live
        ' book of DocumentKind 25, then DemandWritable. The book row itself is not returned.
        refusal = Nothing
        If Not TableExists(c, tx, "TblFinancialTxn") Then
            refusal = Refused("SCHEMA", "تحتاج قاعدة البيانات إلى تحديث لسند مالي؛ أعد تسجيل الدخول بعد تحديث البرنامج.")
            Return False
        End If
        If Table(c, tx, "SELECT SheetID, ISNULL(SheetName,N'') AS SheetName FROM dbo.TblSheet WHERE SheetID=@s AND DocumentType=@k AND ISNULL(Del,0)<>1", "@s", sheetId, "@k", DocumentKind).Rows.Count <> 1 Then
            refusal = Refused("BOOK", "الدفتر ليس دفتر سند مالي.")
            Return False
        End If
        VelratoStoreRepository.DemandWritable(c, tx)
        Return True
    End Function

    ''' <summary>Cancels the approval of one document inside the enclosing
    ''' transaction, with the same checks and side effects as Unapprove.</summary>
    Friend Shared Function UnapproveWithin(c As SqlConnection, tx As SqlTransaction, sheetId As Long, financialTxnId As Long, userNo As Long, rights As SilaFinancialTxnRights) As SilaFinancialTxnResult
        ' Same body as Unapprove's lambda. A refusal returns without rollback, so the caller
        ' decides what happens to its transaction.
        If rights Is Nothing OrElse Not rights.Access OrElse Not rights.Cancel Then Return Refused("RIGHTS", "ليس لديك صلاحية إلغاء اعتماد «سند مالي».")
        Dim refusal As SilaFinancialTxnResult = Nothing
        If Not WithinSheet(c, tx, sheetId, refusal) Then Return refusal
        Dim header = ReadHeader(c, tx, sheetId, financialTxnId)
        If header Is Nothing Then Return Refused("NOT_FOUND", "السند غير موجود أو حُذف.")
        If Num(header("QaidDon")) <> 0 Then Return Refused("LOCKED", "السند مقفل؛ افتح القفل أولًا.")
        If Num(header("DocumentWait")) = 1 Then Return Refused("PENDING", "السند معلّق أصلًا.")
        Dim qaidId = Num(header("QaidID"))
        Dim postStateCode = SilaQaidDocumentCommandService.SetPostingStateWithin(c, tx, qaidId, sheetId, 1, userNo)
        If postStateCode <> "" Then Return Refused("CHANGED", "تغيّر السند أثناء إلغاء الاعتماد (" & postStateCode & ")؛ أعد فتحه.")
        Dim now = DateTime.Now
        Run(c, tx, "UPDATE dbo.TblFinancialTxn SET DocumentWait=1,EditUser=@u,EditDate=@d,EditTime=@t WHERE DocumentType=@s AND FinancialTxnID=@id", "@u", userNo, "@d", now.Date, "@t", now.TimeOfDay, "@s", sheetId, "@id", financialTxnId)
        If Not SkipBalances(c, tx) Then SilaInventoryAtomicOperations.RefreshJournal(qaidId, c, tx)
        RecalculateCurrency(c, tx, header)
        Return New SilaFinancialTxnResult With {.Succeeded = True, .FinancialTxnID = financialTxnId, .SheetID = sheetId, .QaidID = qaidId, .DocumentNo = Txt(header("DocumentNo")), .IsPending = True, .Message = "أُلغي اعتماد «سند مالي» رقم " & Txt(header("DocumentNo")) & " وعاد معلّقًا."}
    End Function

    ''' <summary>Deletes one document inside the enclosing transaction: the
    ''' voucher is soft-deleted together with its journal entry.</summary>
    Friend Shared Function DeleteWithin(c As SqlConnection, tx As SqlTransaction, sheetId As Long, financialTxnId As Long, userNo As Long, rights As SilaFinancialTxnRights) As SilaFinancialTxnResult
        ' Same body as Delete's lambda. When SoftDeleteWithin reports a code, the Del=1 update
        ' made just before stays in the caller's transaction, so callers must roll back on any
        ' refused result.
        If rights Is Nothing OrElse Not rights.Access OrElse Not rights.Delete Then Return Refused("RIGHTS", "ليس لديك صلاحية حذف «سند مالي».")
        Dim refusal As SilaFinancialTxnResult = Nothing
        If Not WithinSheet(c, tx, sheetId, refusal) Then Return refusal
        Dim header = ReadHeader(c, tx, sheetId, financialTxnId)
        If header Is Nothing Then Return Refused("NOT_FOUND", "السند غير موجود أو حُذف.")
        If Num(header("QaidDon")) <> 0 Then Return Refused("LOCKED", "السند مقفل ولا يُحذف؛ افتح القفل أولًا.")
        Dim qaidId = Num(header("QaidID"))
        Dim wasPending = (Num(header("DocumentWait")) = 0)
        Dim now = DateTime.Now
        Run(c, tx, "UPDATE dbo.TblFinancialTxn SET Del=1,DeleteUser=@u,DeleteDate=@d,DeleteTime=@t WHERE DocumentType=@s AND FinancialTxnID=@id AND Del=0", "@u", userNo, "@d", now.Date, "@t", now.TimeOfDay, "@s", sheetId, "@id", financialTxnId)
        If qaidId > 0 Then
            Dim postStateCode = SilaQaidDocumentCommandService.SoftDeleteWithin(c, tx, qaidId)
            If postStateCode <> "" Then Return Refused("CHANGED", "تغيّر السند أثناء الحذف (" & postStateCode & ")؛ أعد فتحه.")
            Run(c, tx, "UPDATE dbo.TblQaidNo SET DeleteUser=@u,DeleteDate=@d,DeleteTime=@t WHERE QaidID=@q", "@u", userNo, "@d", now.Date, "@t", now.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture), "@q", qaidId)
            If wasPending Then
                If Not SkipBalances(c, tx) Then SilaInventoryAtomicOperations.RefreshJournal(qaidId, c, tx)
                RecalculateCurrency(c, tx, header)
            End If
        End If
        Return New SilaFinancialTxnResult With {.Succeeded = True, .FinancialTxnID = financialTxnId, .SheetID = sheetId, .QaidID = qaidId, .DocumentNo = Txt(header("DocumentNo")), .IsPending = True, .Message = "حُذف «سند مالي» رقم " & Txt(header("DocumentNo")) & "."}
    End Function

    ''' <summary>Replaces an existing pending document inside the enclosing
    ''' transaction with the same validation as Save, and approves it on
    ''' request. Pending party lines are resolved to their posting accounts
    ''' for the plan and restored afterwards.</summary>
    Friend Shared Function ReplaceWithin(c As SqlConnection, tx As SqlTransaction, cs As String, draft As SilaFinancialTxnDraft,
                userNo As Long, asApproved As Boolean, sessionBranchId As Long, rights As SilaFinancialTxnRights) As SilaFinancialTxnResult
        ' Handles edits only: a draft without a positive FinancialTxnID is refused. No SaveToken
        ' lookup is made, since no voucher is created.
        If rights Is Nothing OrElse Not rights.Access Then Return Refused("RIGHTS", "ليس لديك صلاحية فتح «سند مالي».")
        If draft Is Nothing OrElse draft.FinancialTxnID <= 0 Then Return Refused("DRAFT", "بيانات السند ناقصة.")
        If Not rights.EditDraft Then Return Refused("RIGHTS", "ليس لديك صلاحية تعديل «سند مالي» المعلّق.")
        If asApproved AndAlso Not rights.Approve Then Return Refused("RIGHTS", "ليس لديك صلاحية اعتماد «سند مالي»؛ احفظه معلّقًا ليعتمده من يملك الاعتماد.")
        Dim refusal As SilaFinancialTxnResult = Nothing
        If Not WithinSheet(c, tx, draft.SheetID, refusal) Then Return refusal
        Dim tokenLines As New Dictionary(Of SilaFinancialTxnLine, Long)
        Try
            ' A non-null class map sends ReadPlannedAccount down the in-transaction path. The map
            ' stays empty, so an account with no classified ancestor, or a database without
            ' AccountClass, gets an empty class.
            Dim pendingAccounts As New Dictionary(Of Long, String)()
            Dim shiftRefusal As SilaFinancialTxnResult = Nothing
            Dim shift = OpenShiftOf(c, tx, userNo, shiftRefusal)
            If shiftRefusal IsNot Nothing Then Return shiftRefusal
            ' Pending party lines are resolved in place as in Save, and each typed id is kept for
            ' the Finally block.
            For Each line In draft.Lines.Where(Function(l) l IsNot Nothing AndAlso (l.PendingPartyID > 0 OrElse l.PendingControlTreeID > 0)).ToList()
                If line.PendingPartyID <= 0 OrElse line.PendingControlTreeID <= 0 Then Return Refused("PARTY", "اختر الحساب المالي وبطاقة الأستاذ المساعد معًا.")
                Dim account = VelratoPartyLinkService.ResolvePostingAccountWithin(c, tx, line.PendingPartyID, line.PendingControlTreeID, "", userNo)
                If line.TreeID > 0 AndAlso line.TreeID <> account Then Return Refused("PARTY", "تغيّر حساب الأستاذ المساعد؛ أعد اختياره.")
                tokenLines(line) = line.TreeID
                line.TreeID = account
            Next
            Dim plan As Plan = Nothing
            Dim planRefusal = PlanDraft(c, cs, draft, userNo, sessionBranchId, rights, plan, tx, pendingAccounts)
            If planRefusal IsNot Nothing Then Return planRefusal
            Dim headerBookRefusal = BookAccountRefusal(c, tx, draft.SheetID, draft.HeaderTreeID, draft.Lines.Where(Function(l) l IsNot Nothing).Select(Function(l) l.TreeID), rights.OverrideBookAccountGroup)
            If headerBookRefusal IsNot Nothing Then Return headerBookRefusal
            Dim result = ReplacePending(c, tx, draft, plan, userNo)
            If Not result.Succeeded Then Return result
            If asApproved Then
                ' Approval also runs in the caller's transaction; after a refusal, the replaced
                ' lines remain there for the caller to roll back.
                Dim approved = ApproveWithin(c, tx, plan.Sheet, result.FinancialTxnID, userNo, shift, rights.OverrideBookAccountGroup)
                If Not approved.Succeeded Then Return approved
                result.IsPending = False
            End If
            result.Message = "«سند مالي» رقم " & result.DocumentNo & If(result.IsPending, " حُفظ معلّقًا (بلا أثر على الأرصدة).", " حُفظ واعتُمد.")
            Return result
        Finally
            For Each line In tokenLines
                line.Key.TreeID = line.Value
            Next
        End Try
    End Function

    ''' <summary>
    ''' Shared frame for single-voucher actions. It opens a connection, starts a serializable
    ''' transaction, checks the book and DemandWritable, runs body, and commits only on a successful
    ''' result. A Nothing result becomes a generic ERROR refusal and any failed result is rolled
    ''' back, so a body may write first and refuse later. History follows the commit when
    ''' writeHistory is set.
    ''' </summary>
    Private Shared Function RunAction(cs As String, sheetId As Long, financialTxnId As Long, userNo As Long, historyTitle As String,
            body As Func(Of SqlConnection, SqlTransaction, DataRow, SilaFinancialTxnResult), Optional writeHistory As Boolean = True) As SilaFinancialTxnResult
        Dim committed = False
        Try
            Using c As New SqlConnection(cs)
                c.Open()
                If Not TableExists(c, Nothing, "TblFinancialTxn") Then Return Refused("SCHEMA", "تحتاج قاعدة البيانات إلى تحديث لسند مالي؛ أعد تسجيل الدخول بعد تحديث البرنامج.")
                Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                    Try
                        Dim sheet = Table(c, tx, "SELECT SheetID, ISNULL(SheetName,N'') AS SheetName FROM dbo.TblSheet WHERE SheetID=@s AND DocumentType=@k AND ISNULL(Del,0)<>1", "@s", sheetId, "@k", DocumentKind)
                        If sheet.Rows.Count <> 1 Then tx.Rollback() : Return Refused("BOOK", "الدفتر ليس دفتر سند مالي.")
                        VelratoStoreRepository.DemandWritable(c, tx)
                        Dim result = body(c, tx, sheet.Rows(0))
                        If result Is Nothing OrElse Not result.Succeeded Then
                            tx.Rollback()
                            Return If(result, Refused("ERROR", "تعذر تنفيذ الإجراء."))
                        End If
                        committed = True
                        tx.Commit()
                        If writeHistory Then History(sheet.Rows(0), result, historyTitle)
                        Return result
                    Catch
                        If Not committed Then
                            Try
                                If tx.Connection IsNot Nothing Then tx.Rollback()
                            Catch
                            End Try
                        End If
                        Throw
                    End Try
                End Using
            End Using
        Catch ex As Exception
            Return Failure(ex, committed)
        End Try
    End Function

    ''' <summary>
    ''' Records the action title with the book name, the document number and the current time in
    ''' invariant format, passing the book and voucher ids to SetUserHistory.
    ''' </summary>
    Private Shared Sub History(sheet As DataRow, result As SilaFinancialTxnResult, title As String)
        Try
            SetUserHistory(result.SheetID, result.FinancialTxnID, title, title & ": [ " & Txt(sheet("SheetName")) & " - رقم " & result.DocumentNo & " ]  عند الساعة: " & Date.Now.ToString(Globalization.CultureInfo.InvariantCulture) & " ")
        Catch
            ' History is best-effort.
        End Try
    End Sub

#End Region

#Region "Reading"

    ''' <summary>
    ''' Returns Nothing both when the session lacks access and when the voucher is not found;
    ''' callers cannot tell the two apart.
    ''' </summary>
    Public Shared Function Load(cs As String, sheetId As Long, financialTxnId As Long) As SilaFinancialTxnDraft
        If Not SilaFinancialTxnRights.FromCurrentSession().Access Then Return Nothing
        Return LoadCore(cs, sheetId, financialTxnId)
    End Function

    ''' <summary>
    ''' Reads one voucher and its non-header lines back into a draft. There is no Del filter, so
    ''' deleted vouchers load with IsDeleted set. Lines carry the document-currency amounts (Currma
    ''' and Currda) as Debit and Credit, so a re-save recomputes base amounts from the rate.
    ''' </summary>
    Friend Shared Function LoadCore(cs As String, sheetId As Long, financialTxnId As Long) As SilaFinancialTxnDraft
        Using c As New SqlConnection(cs)
            c.Open()
            If Not TableExists(c, Nothing, "TblFinancialTxn") Then Return Nothing
            Dim dt = Table(c, Nothing, "SELECT f.*, ISNULL(n.QaidDon,0) AS QaidDon, ISNULL(t.TreeName,N'') AS HeaderTreeName FROM dbo.TblFinancialTxn f LEFT JOIN dbo.TblQaidNo n ON n.QaidID=f.QaidID LEFT JOIN dbo.TblTree t ON t.TreeID=f.HeaderTreeID WHERE f.DocumentType=@s AND f.FinancialTxnID=@id", "@s", sheetId, "@id", financialTxnId)
            If dt.Rows.Count <> 1 Then Return Nothing
            Dim r = dt.Rows(0)
            ' A NULL SaveToken becomes Guid.Empty. Save treats that as no token, because comparing
            ' a Guid with Nothing compares it with Guid.Empty.
            Dim draft As New SilaFinancialTxnDraft With {.SheetID = sheetId, .FinancialTxnID = financialTxnId, .DocumentDate = Convert.ToDateTime(r("DocumentDate"), Globalization.CultureInfo.InvariantCulture),
                .HeaderTreeID = Num(r("HeaderTreeID")), .HeaderTreeCostID = Num(r("HeaderTreeCostID")), .CurrID = Num(r("CurrID")), .CurrSarf = Dec(r("CurrSarf")), .Note = Txt(r("Note")),
                .BranchID = Num(r("BranchID")), .ProjectID = Num(r("ProjectID")), .ProjectItemID = Num(r("ProjectItemID")),
                .SaveToken = If(IsDBNull(r("SaveToken")), Guid.Empty, DirectCast(r("SaveToken"), Guid)),
                .DocumentNo = Txt(r("DocumentNo")), .QaidID = Num(r("QaidID")), .IsPending = (Num(r("DocumentWait")) = 1), .IsLocked = (Num(r("QaidDon")) <> 0),
                .IsDeleted = (Num(r("Del")) <> 0), .ShiftID = Num(r("ShiftID")), .SaveUser = Num(r("SaveUser")), .HeaderTreeName = Txt(r("HeaderTreeName"))}
            ' The confidentiality level is read off the voucher row when the column exists.
            draft.DocumentClassification = If(dt.Columns.Contains("DocumentClassification"), SilaDocumentClassification.Parse(r("DocumentClassification")), SilaDocumentClassificationLevel.Normal)
            ' Reminder values are read only when their columns exist and hold a value; otherwise
            ' the draft keeps its defaults.
            If dt.Columns.Contains("ReminderDate") AndAlso Not IsDBNull(r("ReminderDate")) Then draft.ReminderDate = Convert.ToDateTime(r("ReminderDate"), Globalization.CultureInfo.InvariantCulture).Date
            If dt.Columns.Contains("ReminderTime") AndAlso Not IsDBNull(r("ReminderTime")) Then draft.ReminderTime = DirectCast(r("ReminderTime"), TimeSpan)
            If dt.Columns.Contains("ReminderNote") Then draft.ReminderNote = If(IsDBNull(r("ReminderNote")), "", Convert.ToString(r("ReminderNote"), Globalization.CultureInfo.InvariantCulture).Trim())
            If dt.Columns.Contains("ReminderLeadMinutes") AndAlso Not IsDBNull(r("ReminderLeadMinutes")) Then draft.ReminderLeadMinutes = Convert.ToInt32(r("ReminderLeadMinutes"), Globalization.CultureInfo.InvariantCulture)

            ' Project columns on TblQaid are optional; missing ones read as 0 through
            ' CONVERT(bigint,0).
            Dim projectLines = ColumnExists(c, Nothing, "TblQaid", "ProjectID")
            Dim itemLines = ColumnExists(c, Nothing, "TblQaid", "ProjectItemID")
            ' The header's own account lines are derived on save and are not
            ' loaded as input lines.
            Dim lines = Table(c, Nothing, "SELECT q.TreeID, ISNULL(q.Currma,0) AS Currma, ISNULL(q.Currda,0) AS Currda, ISNULL(q.TreeCostID,0) AS TreeCostID, " & If(projectLines, "ISNULL(q.ProjectID,0)", "CONVERT(bigint,0)") & " AS ProjectID, " & If(itemLines, "ISNULL(q.ProjectItemID,0)", "CONVERT(bigint,0)") & " AS ProjectItemID, ISNULL(q.Note,N'') AS Note, " & VelratoPartyLinkService.AccountDisplaySql("q.TreeID", "ISNULL(t.TreeName,N'')") & " AS TreeName FROM dbo.TblQaid q LEFT JOIN dbo.TblTree t ON t.TreeID=q.TreeID WHERE q.QaidID=@q AND q.TreeID<>@h ORDER BY q.IDNumber", "@q", draft.QaidID, "@h", draft.HeaderTreeID)
            ' Lines come back ordered by IDNumber, with no Del filter on them. TreeName is built
            ' by VelratoPartyLinkService.AccountDisplaySql.
            For Each row As DataRow In lines.Rows
                draft.Lines.Add(New SilaFinancialTxnLine With {.TreeID = Num(row("TreeID")), .Debit = Dec(row("Currma")), .Credit = Dec(row("Currda")),
                    .TreeCostID = Num(row("TreeCostID")), .ProjectID = Num(row("ProjectID")), .ProjectItemID = Num(row("ProjectItemID")),
                    .Note = Txt(row("Note")), .TreeName = Txt(row("TreeName"))})
            Next
            Return draft
        End Using
    End Function

    ''' <summary>First, previous, next or last document of the book. A
    ''' non-positive current id behaves as “last” for previous navigation.</summary>
    Public Shared Function Navigate(cs As String, sheetId As Long, currentId As Long, direction As Integer, sessionBranchId As Long) As Long
        If Not SilaFinancialTxnRights.FromCurrentSession().Access Then Return 0
        Return NavigateCore(cs, sheetId, currentId, direction, sessionBranchId)
    End Function

    ''' <summary>
    ''' direction -2 means first, -1 previous, 1 next and 2 last; any other value returns 0. Example
    ''' with ids 3, 7 and 12 and current 7: -2 gives 3, -1 gives 3, 1 gives 12 and 2 gives 12. From
    ''' 12, direction 1 finds no row and returns 0. Deleted vouchers are not filtered out.
    ''' </summary>
    Friend Shared Function NavigateCore(cs As String, sheetId As Long, currentId As Long, direction As Integer, sessionBranchId As Long) As Long
        Dim condition As String, order As String
        Select Case direction
            Case -2 : condition = "" : order = "ASC"
            Case -1 : condition = "AND FinancialTxnID<@id " : order = "DESC"
            Case 1 : condition = "AND FinancialTxnID>@id " : order = "ASC"
            Case 2 : condition = "" : order = "DESC"
            Case Else : Return 0
        End Select
        If direction = -1 AndAlso currentId <= 0 Then condition = "" : order = "DESC"
        Using c As New SqlConnection(cs)
            c.Open()
            If Not TableExists(c, Nothing, "TblFinancialTxn") Then Return 0
            ' Branch narrowing applies only for a positive session branch. The condition text
            ' comes from VelratoBranchScope.BookCondition, and @b is bound below.
            Dim branchFilter = If(sessionBranchId > 0, VelratoBranchScope.BookCondition("BranchID").TrimStart(), "")
            Return Num(Scalar(c, Nothing, "SELECT TOP(1) FinancialTxnID FROM dbo.TblFinancialTxn WHERE DocumentType=@s " & condition & branchFilter & "ORDER BY FinancialTxnID " & order, "@s", sheetId, "@id", currentId, "@b", sessionBranchId))
        End Using
    End Function

    ''' <summary>
    ''' The same book list PlanDraft validates against, so a book chosen from it passes the BOOK
    ''' check for the same user and branch.
    ''' </summary>
    Public Shared Function LoadBooks(cs As String, userNo As Long, sessionBranchId As Long) As DataTable
        Using c As New SqlConnection(cs)
            c.Open()
            Return SilaAccountTransactionService.LoadBooks(c, Nothing, userNo, sessionBranchId, {DocumentKind})
        End Using
    End Function

    ''' <summary>The account's movements inside the period, optionally
    ''' narrowed by a branch condition.</summary>
    Public Shared Function ListMovements(cs As String, treeId As Long, fromDate As Date, toDate As Date, Optional branchCondition As String = "") As DataTable
        ' Returns an empty table for a non-positive account or when access is missing.
        ' branchCondition is passed to LoadMovements unchanged.
        If treeId <= 0 OrElse Not SilaFinancialTxnRights.FromCurrentSession().Access Then Return New DataTable
        Return SilaAccountTransactionService.LoadMovements(cs, treeId, 0, fromDate, toDate, branchCondition)
    End Function

    ''' <summary>Desktop parity for the book main-account range: an account is
    ''' accepted when root and account are the same, or the account is a
    ''' descendant of the root through TreeParentID.</summary>
    Public Shared Function AccountWithinBookGroup(c As SqlConnection, tx As SqlTransaction, treeID As Long, rootID As Long) As Boolean
        ' A non-positive root means no restriction. The CTE walks down from the root through its
        ' children, so the subtree is expanded before the test, and more than 100 levels below the
        ' root make the query raise an error. Example: root 10 with child 11 and grandchild 12
        ' accepts 12 but refuses a sibling of 10.
        If rootID <= 0 Then Return True
        Return Num(Scalar(c, tx, ";WITH scope AS (SELECT TreeID FROM dbo.TblTree WHERE TreeID=@root UNION ALL SELECT t.TreeID FROM dbo.TblTree t JOIN scope p ON t.TreeParentID=p.TreeID) SELECT COUNT(*) FROM scope WHERE TreeID=@tree OPTION(MAXRECURSION 100)", "@tree", treeID, "@root", rootID)) > 0
    End Function

    ' Book account rules: the header must be the book's fixed account
    ' (EsalTreeID_ma) when one is set, and the line accounts must lie in the
    ' book's account group (EsalTreeID_da) unless the user holds the
    ' overriding right. Nothing is written on a refusal.
    Private Shared Function BookAccountRefusal(c As SqlConnection, tx As SqlTransaction, sheetID As Long, headerID As Long, lineIDs As IEnumerable(Of Long), canOverrideBookGroup As Boolean) As SilaFinancialTxnResult
        ' HOLDLOCK keeps the book row's settings from changing until the transaction ends; the 25
        ' in the query equals DocumentKind. A missing or deleted book is refused before any rule
        ' is applied. Line ids of 0 or less are skipped, and the first account outside the group
        ' stops the scan.
        Dim bookRows = Table(c, tx, "SELECT EsalTreeID_ma,EsalTreeID_da FROM dbo.TblSheet WITH(HOLDLOCK) WHERE SheetID=@s AND DocumentType=25 AND ISNULL(Del,0)<>1", "@s", sheetID)
        If bookRows.Rows.Count <> 1 Then Return Refused("BOOK", "دفتر السند لم يعد متاحًا؛ أعد فتحه.")
        Dim mainAccount = Num(bookRows.Rows(0)("EsalTreeID_ma"))
        If mainAccount > 0 AndAlso headerID <> mainAccount Then Return Refused("BOOK_HEADER", "حساب الرأس ثابت في إعدادات هذا الدفتر؛ اختر الحساب المحدد له.")
        Dim allowedGroup = Num(bookRows.Rows(0)("EsalTreeID_da"))
        If allowedGroup > 0 AndAlso Not canOverrideBookGroup Then
            For Each lineID In lineIDs
                If lineID > 0 AndAlso Not AccountWithinBookGroup(c, tx, lineID, allowedGroup) Then
                    Return Refused("BOOK_LINE_GROUP", "الحساب المقابل خارج مجموعة الحسابات المحددة لهذا الدفتر.")
                End If
            Next
        End If
        Return Nothing
    End Function

    ' Creates a financial voucher book: the book row, its numbering table and
    ' the access of the creator's group.
    Public Shared Function CreateBook(cs As String, sheetName As String, userNo As Long) As SilaFinancialTxnResult
        ' User 0 skips the permission lookup; other users need the BarSheet legacy right.
        Dim allowed = (userNo = 0 OrElse SilaPermissionEvaluator.CanExecuteLegacyField("BarSheet", False))
        Return CreateBook(cs, sheetName, userNo, allowed)
    End Function

    Friend Shared Function CreateBook(cs As String, sheetName As String, userNo As Long, allowed As Boolean) As SilaFinancialTxnResult
        If Not allowed Then Return Refused("RIGHTS", "ليس لديك صلاحية «الدفاتر المالية» لإنشاء دفتر.")
        Dim name = Txt(sheetName)
        If name = "" Then Return Refused("NAME", "اكتب اسم الدفتر.")
        Dim committed = False
        Try
            Using c As New SqlConnection(cs)
                c.Open()
                Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                    Try
                        ' The name check locks the matching range, so two creations with the same
                        ' name cannot both pass. The new name is normalised by Txt before the
                        ' comparison.
                        If Scalar(c, tx, "SELECT 1 FROM dbo.TblSheet WITH(UPDLOCK,HOLDLOCK) WHERE SheetName=@n AND ISNULL(Del,0)<>1", "@n", name) IsNot Nothing Then tx.Rollback() : Return Refused("NAME", "اسم الدفتر هذا موجود مسبقًا.")
                        Dim saveAt = DateTime.Now
                        Dim sheetId = Num(InsertRow(c, tx, "TblSheet", New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                            {"SheetName", name}, {"DocumentType", DocumentKind}, {"Del", 0}, {"SaveUser", userNo}, {"SaveDate", saveAt.Date}, {"SaveTime", saveAt.ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)}}, "SheetID"))
                        Dim tableName = NumberTablePrefix & sheetId.ToString(Globalization.CultureInfo.InvariantCulture)
                        ' The numbering table is named from the new SheetID with
                        ' NumberTablePrefix, which matches the pattern PlanDraft requires, and its
                        ' identity FinancialTxnID starts at 1. SQL Server keeps CREATE TABLE
                        ' inside the transaction, so a later failure removes the table together
                        ' with the book row.
                        Run(c, tx, "CREATE TABLE dbo.[" & tableName & "]([FinancialTxnID] [bigint] IDENTITY(1,1) NOT NULL,[SaveUser] [bigint] NULL,CONSTRAINT [PK_" & tableName & "] PRIMARY KEY CLUSTERED([FinancialTxnID] ASC))")
                        Run(c, tx, "UPDATE dbo.TblSheet SET TblNoName=@t WHERE SheetID=@s", "@t", tableName, "@s", sheetId)
                        ' Access goes to the creator's group. With no group (0 or user not found),
                        ' group 1 is used when it exists, otherwise the lowest group in
                        ' TblSecurity. An existing pair is not duplicated, and with no groups at
                        ' all no access row is written.
                        Run(c, tx, "DECLARE @g bigint=(SELECT TOP(1) NULLIF(u.GroupNo,0) FROM dbo.TblUser u WHERE u.UserNo=@u); IF @g IS NULL SET @g=(SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblSecurity WHERE GroupNo=1) THEN 1 ELSE MIN(GroupNo) END FROM dbo.TblSecurity); IF @g IS NOT NULL AND NOT EXISTS(SELECT 1 FROM dbo.TblGroupAndSheet g WHERE g.GroupNo=@g AND g.SheetID=@s) INSERT dbo.TblGroupAndSheet(GroupNo,SheetID) VALUES(@g,@s)", "@s", sheetId, "@u", userNo)
                        committed = True
                        tx.Commit()
                        ' History runs after the commit, and its errors are ignored, so it cannot
                        ' undo the book.
                        Try
                            SetUserHistory(0, 0, "إضافة دفتر", "إضافة الدفتر [ " & sheetId.ToString(Globalization.CultureInfo.InvariantCulture) & " - " & name & " ]  عند الساعة: " & Date.Now.ToString(Globalization.CultureInfo.InvariantCulture) & " ")
                        Catch
                        End Try
                        Return New SilaFinancialTxnResult With {.Succeeded = True, .SheetID = sheetId, .Message = "أُنشئ دفتر «" & name & "»."}
                    Catch
                        If Not committed Then
                            Try
                                If tx.Connection IsNot Nothing Then tx.Rollback()
                            Catch
                            End Try
                        End If
                        Throw
                    End Try
                End Using
            End Using
        Catch ex As Exception
            Return Failure(ex, committed)
        End Try
    End Function

#End Region

#Region "PlanTypes"

    ''' <summary>
    ''' One TblQaid row to write: CurrMa and CurrDa in the document currency, Ma and Da in base
    ''' currency, with only one side non-zero. Derived header rows take their amounts from the line
    ''' totals.
    ''' </summary>
    Private NotInheritable Class PlannedLine
        Public TreeID, CostCenterID, ProjectID, ProjectItemID As Long
        Public CurrMa, CurrDa, Ma, Da As Decimal
        Public Note As String = ""
    End Class

    ''' <summary>
    ''' Validated output of PlanDraft, read by InsertDocument and ReplacePending, with Sheet also
    ''' passed to ApproveWithin. Rate stays 1 for base-currency vouchers. Lines holds the typed
    ''' lines first and then up to two derived header rows.
    ''' </summary>
    Private NotInheritable Class Plan
        Public Sheet As DataRow
        Public SheetName As String = ""
        Public NumberTable As String = ""
        Public CurrID As Long
        Public Rate As Decimal = 1
        Public BaseCurrID As Long
        Public Note As String = ""
        Public DocumentDate As DateTime
        Public Lines As New List(Of PlannedLine)
    End Class

#End Region

End Class
