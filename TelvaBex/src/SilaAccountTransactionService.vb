' Turns one quick account line into a real receipt, payment, transfer receipt or journal entry,
' and keeps a link table so the same line is not saved twice. PlanRow reads both accounts and
' checks rights, currency, cost centres, projects and customer ceilings. It then chooses the
' document kind and the debit and credit sides from the amount's sign and the account's natural
' side, and picks a book, all without writing anything. ConfirmRow and ConfirmRowWithin first look
' up the line's RowUuid in TblAccountTransaction, then plan, save through the existing receipt or
' journal services, and insert the link row with a SHA-256 hash of CanonicalPayload in the same
' transaction. LoadMovements builds a read-only statement for one account, the category members
' maintain TblAccountTxnCategory, and every database call goes through the Cmd, Scalar, Table and
' Run helpers, which take parameters as name/value pairs.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' خدمة «معاملات الحساب السريعة»: تجعل السطر الواحد مستندًا محاسبيًا حقيقيًا (إيصال قبض / إيصال دفع /
''' إيصال تسوية / قيد يومية) عبر مسارات الحفظ القائمة بلا تغيير، وتسجل الربط في سجل مستقل يمنع التكرار.
''' </summary>
Friend NotInheritable Class SilaAccountTransactionService

    ''' <summary>
    ''' These are document-kind codes: PlanRow stores one in plan.Kind, LoadBooks filters
    ''' TblSheet.DocumentType by them, and RecordRow writes the chosen one as RowKind. The literals
    ''' 8, 9 and 12 in IsCashOrBank and 11 in RecordReplayedRow are the same values.
    ''' </summary>
    Friend Const KindReceipt As Integer = 8
    Friend Const KindPayment As Integer = 9
    Friend Const KindJournal As Integer = 11
    Friend Const KindTransfer As Integer = 12

    ''' <summary>
    ''' مفردات في اسم الحساب تدل على أنه حساب مقابل، فلا يُستدل من الاسم على جانبه الطبيعي.
    ''' </summary>
    Private Shared ReadOnly ContraWords As String() = {
        "مجمع", "مخصص", "خصم", "مردودات", "مرتجع", "مرتجعات"
    }

    ''' <summary>
    ''' The constructor is private and every member is Shared, so the class is used only through its
    ''' type name.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' بديل اختياري لحفظ القيد؛ إن لم يُضبط يُستعمل مسار حفظ القيود المعتاد.
    ''' </summary>
    Friend Shared JournalCommitter As Func(Of Object, Object, SqlConnection, SqlTransaction, Object)

#Region "الوصول إلى قاعدة بيانات الشركة"

    ''' <summary>
    ''' Builds a command bound to the caller's connection and transaction, with pairs alternating
    ''' name, value, name, value.
    ''' </summary>
    Private Shared Function Cmd(c As SqlConnection, tx As SqlTransaction, sql As String,
                                ParamArray pairs() As Object) As SqlCommand
        ' This 120-second timeout applies to every query run through Scalar, Table and Run.
        Dim q As New SqlCommand(sql, c, tx) With {.CommandTimeout = 120}
        Dim i = 0
        ' The loop steps two at a time, so an unpaired trailing element is ignored: with five
        ' elements it binds indexes 0/1 and 2/3 and skips 4.
        Do While pairs IsNot Nothing AndAlso i + 1 < pairs.Length
            Dim v = pairs(i + 1)
            ' A Nothing value is sent as DBNull. AddWithValue infers the SQL type from the .NET
            ' value, so a String becomes nvarchar, and ExistingRecord and RecordRow both hash the
            ' canonical text in that form.
            q.Parameters.AddWithValue(Convert.ToString(pairs(i), CultureInfo.InvariantCulture), If(v, DBNull.Value))
            i += 2
        Loop
        Return q
    End Function

    ''' <summary>
    ''' Returns the first column of the first row, mapping both "no row" and SQL NULL to Nothing;
    ''' ColumnExists, TableExists and the lookups below rely on that mapping.
    ''' </summary>
    Private Shared Function Scalar(c As SqlConnection, tx As SqlTransaction, sql As String,
                                   ParamArray pairs() As Object) As Object
        Using q = Cmd(c, tx, sql, pairs)
            Dim result = q.ExecuteScalar()
            Return If(result Is Nothing OrElse IsDBNull(result), Nothing, result)
        End Using
    End Function

    ''' <summary>
    ''' Fills and returns a new DataTable, so an empty result gives zero rows, never Nothing.
    ''' </summary>
    Private Shared Function Table(c As SqlConnection, tx As SqlTransaction, sql As String,
                                  ParamArray pairs() As Object) As DataTable
        Using q = Cmd(c, tx, sql, pairs), da As New SqlDataAdapter(q)
            Dim t As New DataTable()
            da.Fill(t)
            Return t
        End Using
    End Function

    ''' <summary>
    ''' Executes a statement and discards its result and row count.
    ''' </summary>
    Private Shared Sub Run(c As SqlConnection, tx As SqlTransaction, sql As String,
                           ParamArray pairs() As Object)
        Using q = Cmd(c, tx, sql, pairs)
            q.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Converts a database value to a whole number, giving 0 for Nothing, DBNull and anything not
    ''' convertible. Decimal.Round with no mode rounds halves to even, so 2.5 gives 2 and 3.5 gives
    ''' 4.
    ''' </summary>
    Private Shared Function Num(value As Object) As Long
        If value Is Nothing OrElse IsDBNull(value) Then Return 0
        Try
            Return Convert.ToInt64(Decimal.Round(Convert.ToDecimal(value, CultureInfo.InvariantCulture), 0),
                                   CultureInfo.InvariantCulture)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Works like Num but keeps the fraction. Unconvertible values also become 0, which CompanyFlag
    ''' and CeilingMessage read as "not set" or "no limit".
    ''' </summary>
    Private Shared Function Dec(value As Object) As Decimal
        If value Is Nothing OrElse IsDBNull(value) Then Return 0D
        Try
            Return Convert.ToDecimal(value, CultureInfo.InvariantCulture)
        Catch
            Return 0D
        End Try
    End Function

    ''' <summary>
    ''' Collapses every run of whitespace, including tabs and newlines, to one space and then trims,
    ''' so "  a\n  b " becomes "a b". Notes are validated, hashed and saved in this form.
    ''' </summary>
    Private Shared Function Txt(value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return Regex.Replace(Convert.ToString(value, CultureInfo.InvariantCulture), "\s+", " ").Trim()
    End Function

    ''' <summary>
    ''' COL_LENGTH returns NULL when the table or column is absent, and Scalar turns that NULL into
    ''' Nothing.
    ''' </summary>
    Private Shared Function ColumnExists(c As SqlConnection, tx As SqlTransaction,
                                         tableName As String, columnName As String) As Boolean
        Return Scalar(c, tx, "SELECT COL_LENGTH(@t,@c)", "@t", "dbo." & tableName, "@c", columnName) IsNot Nothing
    End Function

    ''' <summary>يفحص وجود الجدول في قاعدة الشركة.</summary>
    Private Shared Function TableExists(c As SqlConnection, tx As SqlTransaction,
                                        tableName As String) As Boolean
        ' OBJECT_ID with type U is NULL unless a user table of that name exists under dbo.
        Return Scalar(c, tx, "SELECT OBJECT_ID(@t,N'U')", "@t", "dbo." & tableName) IsNot Nothing
    End Function

    ''' <summary>قيمة ترويسة الشركة؛ تُقرأ من المستوى صفر من TblProgSetting.</summary>
    Private Shared Function CompanyFlag(c As SqlConnection, tx As SqlTransaction,
                                        columnName As String) As Boolean
        ' The column name is concatenated into the SQL below, so it is first looked up in the
        ' table; a missing column reads as False instead of raising a SQL error.
        If Not ColumnExists(c, tx, "TblProgSetting", columnName) Then Return False
        ' Uses the lowest-IDNumber row whose ProgGroupNo is 0 or NULL. No such row gives Nothing,
        ' which becomes 0 and therefore False, while any non-zero value, negatives included,
        ' counts as set.
        Dim v = Scalar(c, tx,
            "SELECT TOP(1) CONVERT(decimal(19,4),ISNULL([" & columnName & "],0)) " &
            "FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber")
        Return Dec(v) <> 0
    End Function

    ''' <summary>عملة النظام من الترويسة، وإلا 1.</summary>
    Friend Shared Function BaseCurrencyId(c As SqlConnection, tx As SqlTransaction) As Long
        ' A missing settings row, a NULL CurrID or a value of zero or less all fall back to
        ' currency 1.
        Dim v = Num(Scalar(c, tx, "SELECT TOP(1) ISNULL(CurrID,1) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber"))
        Return If(v > 0, v, 1L)
    End Function

#End Region

#Region "الدفاتر"

    ''' <summary>
    ''' Gives the user-facing caption for a kind, used in refusals and result messages; unknown
    ''' kinds get the generic caption.
    ''' </summary>
    Friend Shared Function KindCaption(kind As Integer) As String
        Select Case kind
            Case KindReceipt : Return "إيصال قبض"
            Case KindPayment : Return "إيصال دفع"
            Case KindTransfer : Return "إيصال تسوية"
            Case KindJournal : Return "قيد"
            Case Else : Return "مستند"
        End Select
    End Function

    ''' <summary>
    ''' دفاتر المستند المتاحة للمستخدم: غير المحذوفة، المقيدة بنطاق الفرع، والمفتوحة لمجموعته.
    ''' </summary>
    Friend Shared Function LoadBooks(c As SqlConnection, tx As SqlTransaction,
                                     userNo As Long, sessionBranchId As Long,
                                     Optional kinds As IEnumerable(Of Integer) = Nothing) As DataTable
        ' With no filter all four kinds are loaded, whereas PickReceiptBook and PickJournalBook
        ' each pass a single kind.
        Dim wanted As Integer() = If(kinds Is Nothing,
            {KindReceipt, KindPayment, KindJournal, KindTransfer}, kinds.ToArray())
        ' Schemas without TblSheet.BranchID leave that column out of the select list, and then get
        ' no branch filter and no branch ordering.
        Dim hasBranch = ColumnExists(c, tx, "TblSheet", "BranchID")
        Dim sb As New StringBuilder(
            "SELECT s.SheetID, ISNULL(s.SheetName,N'') AS SheetName, " &
            "CONVERT(int,ISNULL(s.DocumentType,0)) AS DocumentType, " &
            "ISNULL(s.TblNoName,N'') AS TblNoName, " &
            If(hasBranch, "CONVERT(bigint,ISNULL(s.BranchID,0)) AS BranchID, ", "") &
            "CONVERT(bigint,ISNULL(s.EsalTreeID_ma,0)) AS EsalTreeID_ma, " &
            "CONVERT(bigint,ISNULL(s.EsalTreeID_ma2,0)) AS EsalTreeID_ma2, " &
            "CONVERT(bigint,ISNULL(s.EsalTreeID_da,0)) AS EsalTreeID_da, " &
            "CONVERT(bigint,ISNULL(s.EsalTreeID_da2,0)) AS EsalTreeID_da2, " &
            "CONVERT(bigint,ISNULL(s.EsalCurrID,0)) AS EsalCurrID, " &
            "CONVERT(bigint,ISNULL(s.EsalTreeCostID_ma,0)) AS EsalTreeCostID_ma, " &
            "CONVERT(bigint,ISNULL(s.EsalTreeCostID_da,0)) AS EsalTreeCostID_da, " &
            "CONVERT(bigint,ISNULL(s.QaidCurrID,0)) AS QaidCurrID, " &
            "CONVERT(bigint,ISNULL(s.QaidTreeCostID,0)) AS QaidTreeCostID " &
            "FROM dbo.TblSheet s " &
            "WHERE ISNULL(s.Del,0)<>1 AND s.DocumentType IN (" &
            String.Join(",", wanted.Select(Function(k) k.ToString(CultureInfo.InvariantCulture))) & ") ")
        ' The branch condition fragment from VelratoBranchScope is appended as it is, and only
        ' when a session branch is set.
        If sessionBranchId > 0 AndAlso hasBranch Then
            sb.Append(VelratoBranchScope.BookCondition("s.BranchID").TrimStart())
        End If
        ' A userNo of 0 skips the group filter and returns every live book of the wanted kinds.
        ' Otherwise, only books linked in TblGroupAndSheet to the user's group are kept.
        If userNo <> 0 Then
            sb.Append("AND s.SheetID IN (SELECT g.SheetID FROM dbo.TblGroupAndSheet g " &
                      "WHERE g.GroupNo=(SELECT u.GroupNo FROM dbo.TblUser u WHERE u.UserNo=@u)) ")
        End If
        sb.Append("ORDER BY ")
        ' The branch ordering key is added only when it is not the literal "0".
        If sessionBranchId > 0 AndAlso hasBranch AndAlso
           VelratoBranchScope.BookOrderKey("s.BranchID") <> "0" Then
            sb.Append(VelratoBranchScope.BookOrderKey("s.BranchID")).Append(", ")
        End If
        ' SheetID is the final tiebreak. Both pickers re-sort the rows by preferred book and
        ' SheetID, so this ordering matters only to callers that show the list.
        sb.Append(SilaDocumentTypeNames.DisplayOrderSql("s.DocumentType")).Append(", s.SheetID")
        ' Both @b and @u are bound on every call, even when the fragments that would use them were
        ' not appended.
        Return Table(c, tx, sb.ToString(), "@b", sessionBranchId, "@u", userNo)
    End Function

    ''' <summary>
    ''' This overload opens its own connection, runs without a transaction and loads all four kinds.
    ''' </summary>
    Friend Shared Function LoadBooks(cs As String, userNo As Long, sessionBranchId As Long) As DataTable
        Using c As New SqlConnection(cs)
            c.Open()
            Return LoadBooks(c, Nothing, userNo, sessionBranchId)
        End Using
    End Function

#End Region

#Region "طبيعة الحساب"

    ''' <summary>
    ''' الجانب الطبيعي للحساب من تصنيفه: 1 مدين، -1 دائن، 0 غير معروف. الحساب المقابل
    ''' (مجمع، مخصص…) لا جانب طبيعي له.
    ''' </summary>
    Friend Shared Function NaturalSideOf(accountClass As String, accountName As String) As Integer
        ' مفردات الحساب المقابل في الاسم تنفي الاستدلال.
        For Each word In VelratoAccountClassifier.NormalizeText(accountName) _
            .Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            ' The name is checked before the class. An account whose normalised name contains one
            ' of ContraWords as a whole word gets 0, even if its class is, for example,
            ' fixed_asset.
            If ContraWords.Contains(word) Then Return 0
        Next
        ' Class matching is trimmed and case-insensitive. A Nothing class becomes an empty string
        ' and falls to Case Else.
        Select Case If(accountClass, "").Trim().ToLowerInvariant()
            ' الأصول والمصروفات مدينة بطبيعتها.
            Case "receivable", "cash", "bank", "current_asset", "inventory",
                 "fixed_asset", "noncurrent_asset",
                 "expense", "cost_of_revenue", "depreciation"
                Return 1
            ' الالتزامات وحقوق الملكية والإيرادات دائنة بطبيعتها.
            Case "payable", "current_liability", "noncurrent_liability",
                 "equity", "income", "other_income"
                Return -1
            Case Else
                ' تصنيف غير معرّف أو غير معروف: لا جانب طبيعي.
                Return 0
        End Select
    End Function

    ''' <summary>القراءة العامة: معلومات الحساب المعتمدة للمستخدم الحالي.</summary>
    Friend Shared Function ReadAccount(c As SqlConnection, tx As SqlTransaction, cs As String,
                                       treeId As Long, userNo As Long) As SilaAccountTxnAccount
        ' Passing Nothing as the class makes ReadAccountCore resolve it through
        ' SilaAccountClassService.
        Return ReadAccountCore(c, tx, cs, treeId, userNo, Nothing)
    End Function

    ''' <summary>
    ''' القراءة مع تصنيف معروف مسبقًا، فلا يُعاد حساب التصنيف.
    ''' </summary>
    Friend Shared Function ReadAccountWithClass(c As SqlConnection, tx As SqlTransaction, cs As String,
                                                treeId As Long, userNo As Long,
                                                accountClass As String) As SilaAccountTxnAccount
        ' Only Nothing triggers a class lookup, so an empty string passed here is kept as the
        ' class and yields natural side 0 unless the account is cash or bank.
        Return ReadAccountCore(c, tx, cs, treeId, userNo, accountClass)
    End Function

    Private Shared Function ReadAccountCore(c As SqlConnection, tx As SqlTransaction, cs As String,
                                            treeId As Long, userNo As Long,
                                            accountClass As String) As SilaAccountTxnAccount
        ' Problem stays empty only when every check passes. Callers test Problem <> "", which in
        ' Visual Basic is also False when the string is Nothing.
        Dim result As New SilaAccountTxnAccount With {.TreeID = treeId}
        ' Checks stop at the first failure, in this order: no ID, not in the chart, deleted, then
        ' not a leaf. Hidden accounts are not refused here; PlanRow decides that from the user's
        ' rights.
        If treeId <= 0 Then
            result.Problem = "الحساب غير محدد."
            Return result
        End If
        ' IsLeaf is 1 when no non-deleted account has this one as TreeParentID, so deleted
        ' children do not make an account a parent.
        Dim t = Table(c, tx, "SELECT ISNULL(t.TreeName,N'') AS TreeName, " &
            "ISNULL(t.Del,0) AS Del, ISNULL(t.HideTree,0) AS HideTree, " &
            "ISNULL(t.IsMa,0) AS IsMa, ISNULL(t.IsDa,0) AS IsDa, " &
            "ISNULL(t.TreeParentID,0) AS ParentID, " &
            "CASE WHEN EXISTS(SELECT 1 FROM dbo.TblTree k " &
            "WHERE k.TreeParentID=t.TreeID AND ISNULL(k.Del,0)=0) THEN 0 ELSE 1 END AS IsLeaf " &
            "FROM dbo.TblTree t WHERE t.TreeID=@t", "@t", treeId)
        If t.Rows.Count = 0 Then
            result.Problem = "الحساب غير موجود في دليل الحسابات."
            Return result
        End If
        With t.Rows(0)
            ' A Del value of 0 or NULL counts as existing, and any other value marks the account
            ' deleted.
            result.Exists = Num(.Item("Del")) = 0
            result.Name = Txt(.Item("TreeName"))
            result.ParentID = Num(.Item("ParentID"))
            result.IsLeaf = Num(.Item("IsLeaf")) = 1
            result.IsHidden = Num(.Item("HideTree")) <> 0
            result.IsMa = Num(.Item("IsMa")) <> 0
            result.IsDa = Num(.Item("IsDa")) <> 0
        End With
        If Not result.Exists Then
            result.Problem = "الحساب «" & result.Name & "» محذوف."
            Return result
        End If
        If Not result.IsLeaf Then
            result.Problem = "«" & result.Name & "» حساب إجمالي له حسابات تحتها؛ اختر الحساب التحليلي."
            Return result
        End If
        ' الخزنة والبنك إما خزنة المستخدم أو بطاقته، أو بتصنيف الحساب في الدليل.
        result.AccountClass = If(accountClass, SilaAccountClassService.ResolveClassFor(cs, treeId))
        result.IsCashBank = IsCashOrBank(c, tx, treeId, userNo, result.AccountClass)
        ' الصندوق والبنك جانبهما الطبيعي مدين.
        result.NaturalSide = If(result.IsCashBank, 1, NaturalSideOf(result.AccountClass, result.Name))
        Return result
    End Function

    ''' <summary>
    ''' هل الحساب خزنة أو بنك: خزنة المستخدم أو بطاقته، أو تصنيفه، أو وقوعه تحت أحد جذور
    ''' حسابات دفاتر الإيصالات.
    ''' </summary>
    Private Shared Function IsCashOrBank(c As SqlConnection, tx As SqlTransaction,
                                         treeId As Long, userNo As Long,
                                         accountClass As String) As Boolean
        ' Tests run in order and the first match returns True: the user's KhazenaID or
        ' CardKhazenaID, then a cash or bank class, then the ancestor search below. An unknown
        ' userNo returns no row and simply skips the first test.
        Dim u = Table(c, tx,
            "SELECT ISNULL(KhazenaID,0) AS K, ISNULL(CardKhazenaID,0) AS C " &
            "FROM dbo.TblUser WHERE UserNo=@u", "@u", userNo)
        If u.Rows.Count > 0 AndAlso (Num(u.Rows(0)("K")) = treeId OrElse Num(u.Rows(0)("C")) = treeId) Then _
            Return True
        ' The class test is trimmed and case-insensitive, as in NaturalSideOf. The query then
        ' collects debit-side roots of kind 8 and 12 books and credit-side roots of kind 9 and 12
        ' books, and walks up TreeParentID from the account for up to 60 levels. Example: account
        ' 500 under 40 under 4, with a receipt book whose EsalTreeID_ma is 4, reaches 4 at depth 2
        ' and counts as cash or bank. The account itself never matches, because up.TreeID<>@a
        ' excludes it.
        Select Case If(accountClass, "").Trim().ToLowerInvariant()
            Case "cash", "bank" : Return True
        End Select
        ' وإلا: هل يقع الحساب تحت جذر حسابات في دفاتر القبض أو الدفع أو التسوية؟
        Return Scalar(c, tx,
            ";WITH roots AS (" &
            "SELECT EsalTreeID_ma AS v FROM dbo.TblSheet WHERE DocumentType IN (8,12) AND ISNULL(Del,0)<>1 " &
            "UNION SELECT EsalTreeID_ma2 FROM dbo.TblSheet WHERE DocumentType IN (8,12) AND ISNULL(Del,0)<>1 " &
            "UNION SELECT EsalTreeID_da FROM dbo.TblSheet WHERE DocumentType IN (9,12) AND ISNULL(Del,0)<>1 " &
            "UNION SELECT EsalTreeID_da2 FROM dbo.TblSheet WHERE DocumentType IN (9,12) AND ISNULL(Del,0)<>1), " &
            "up AS (SELECT TreeID,TreeParentID,0 AS Depth FROM dbo.TblTree WHERE TreeID=@a " &
            "UNION ALL SELECT p.TreeID,p.TreeParentID,u.Depth+1 FROM dbo.TblTree p " &
            "JOIN up u ON p.TreeID=u.TreeParentID WHERE u.Depth<60) " &
            "SELECT TOP(1) up.TreeID FROM up WHERE up.TreeID<>@a " &
            "AND up.TreeID IN (SELECT v FROM roots WHERE ISNULL(v,0)>0) OPTION(MAXRECURSION 100)", "@a", treeId) IsNot Nothing
    End Function

#End Region

#Region "إعداد الحركة"

    ''' <summary>
    ''' Builds a rejected plan carrying a stable code and a user message. Every planning refusal
    ''' goes through this function, so Accepted stays False on each of them.
    ''' </summary>
    Private Shared Function Refuse(code As String, message As String) As SilaAccountTxnPlan
        Return New SilaAccountTxnPlan With {.Accepted = False, .Code = code, .Message = message}
    End Function

    ''' <summary>
    ''' يحدد نوع المستند وجانبيه والعملة والسعر ومراكز التكلفة والدفتر للسطر، بلا كتابة.
    ''' يعيد أول مخالفة إن وُجدت.
    ''' </summary>
    Friend Shared Function PlanRow(cs As String, payload As SilaAccountTxnPayload,
                                   userNo As Long, sessionBranchId As Long,
                                   rights As SilaAccountTxnRights) As SilaAccountTxnPlan
        ' Opens its own connection and plans without a transaction.
        Using c As New SqlConnection(cs)
            c.Open()
            Return PlanRow(c, Nothing, cs, payload, userNo, sessionBranchId, rights)
        End Using
    End Function

    Friend Shared Function PlanRow(c As SqlConnection, tx As SqlTransaction, cs As String,
                                   payload As SilaAccountTxnPayload, userNo As Long,
                                   sessionBranchId As Long,
                                   rights As SilaAccountTxnRights) As SilaAccountTxnPlan
        ' Checks run in this order, and the first failure is returned: payload, amount, note,
        ' date, then the two accounts.
        If payload Is Nothing OrElse rights Is Nothing Then Return Refuse("PAYLOAD", "بيانات السطر ناقصة.")
        ' Rounding to 3 places, with halves away from zero, happens before the zero test. So
        ' 0.0004 becomes 0 and is refused, while -0.0005 becomes -0.001 and is accepted.
        Dim amount = Decimal.Round(payload.Amount, 3, MidpointRounding.AwayFromZero)
        If amount = 0 Then Return Refuse("AMOUNT", "اكتب قيمة السطر (موجبة أو سالبة).")
        Dim note = Txt(payload.Note)
        If note = "" Then Return Refuse("NOTE", "اكتب البيان.")
        ' The 500-character limit applies to the note after Txt has collapsed its whitespace.
        If note.Length > 500 Then Return Refuse("NOTE", "البيان أطول من 500 حرف.")
        ' Only the year is checked, so any date from 2000 through 2100 passes.
        If payload.TxnDate.Year < 2000 OrElse payload.TxnDate.Year > 2100 Then _
            Return Refuse("DATE", "تاريخ السطر غير صالح.")

        ' This test runs before CounterTreeID is checked, so two zero IDs reach the COUNTER
        ' refusal instead. Refusing equal IDs also lets CheckGeneralRules and BookMisfit tell the
        ' debit and credit sides apart by TreeID.
        If payload.AccountTreeID = payload.CounterTreeID AndAlso payload.CounterTreeID > 0 Then _
            Return Refuse("SAME_ACCOUNT", "الحساب المقابل هو نفس الحساب؛ اختر حسابًا أو تصنيفًا آخر.")

        If payload.CounterTreeID <= 0 Then Return Refuse("COUNTER", "اختر الطرف المقابل أو التصنيف.")
        Dim account = ReadAccount(c, tx, cs, payload.AccountTreeID, userNo)
        If account.Problem <> "" Then Return Refuse("ACCOUNT", account.Problem)
        Dim reference = ReadAccount(c, tx, cs, payload.CounterTreeID, userNo)
        If reference.Problem <> "" Then Return Refuse("COUNTER", reference.Problem)

        ' Needs SeeHiddenAccounts when either of the two accounts is hidden.
        If account.IsHidden OrElse reference.IsHidden Then
            If Not rights.SeeHiddenAccounts _
                Then Return Refuse("HIDDEN", "أحد الحسابين مخفي وليس لديك صلاحية التعامل مع الحسابات المخفية.")
        End If

        Dim baseCurrId = BaseCurrencyId(c, tx)
        ' A CurrID of 0 or less means the base currency. In that case the rate stays 1 and neither
        ' the licence nor TblCurrency is checked.
        Dim currId = If(payload.CurrID <= 0, baseCurrId, payload.CurrID)
        Dim rate As Decimal = 1
        If currId <> baseCurrId Then
            If Not rights.CurrencyLicensed _
                Then Return Refuse("CURRENCY", "تعدد العملات غير مرخّص لهذه الشركة؛ السطر بعملة النظام فقط.")
            Dim cur = Table(c, tx, "SELECT ISNULL(CurrSarf,0) AS CurrSarf FROM dbo.TblCurrency " &
                                   "WHERE CurrID=@id AND ISNULL(Del,0)<>1", "@id", currId)
            If cur.Rows.Count = 0 Then Return Refuse("CURRENCY", "العملة المختارة غير موجودة.")
            ' كمسار المستندات: السعر في السطر، وإلا سعر العملة المسجل.
            rate = If(payload.CurrSarf > 0, payload.CurrSarf, Dec(cur.Rows(0)("CurrSarf")))
            ' The rate is rounded to 4 places before the positivity test, so 0.00004 becomes 0 and
            ' is refused.
            rate = Decimal.Round(rate, 4, MidpointRounding.AwayFromZero)
            If rate <= 0 Then Return Refuse("CURRENCY", "سعر صرف العملة المختارة غير مضبوط.")
        End If

        ' Magnitude is always positive; the sign of amount is used only to choose the kind and
        ' sides below.
        Dim plan As New SilaAccountTxnPlan With {
            .Account = account, .Counter = reference, .Magnitude = Math.Abs(amount),
            .CurrID = currId, .Rate = rate, .BaseCurrID = baseCurrId,
            .CurrencyLicensed = rights.CurrencyLicensed}

        ' When both accounts are cash or bank the line is a transfer. When only the line's account
        ' is, a positive amount makes a receipt that debits it, and a negative amount makes a
        ' payment that credits it. Example: a cash account with amount -50 gives a payment
        ' debiting the counter and crediting the cash account. A cash counter beside a non-cash
        ' account still gives a journal.
        If account.IsCashBank Then
            If account.IsCashBank AndAlso reference.IsCashBank Then
                plan.Kind = KindTransfer
                If amount > 0 Then
                    plan.DebitTreeID = account.TreeID : plan.CreditTreeID = reference.TreeID
                Else
                    plan.DebitTreeID = reference.TreeID : plan.CreditTreeID = account.TreeID
                End If
            ElseIf amount > 0 Then
                plan.Kind = KindReceipt
                plan.DebitTreeID = account.TreeID : plan.CreditTreeID = reference.TreeID
            Else
                plan.Kind = KindPayment
                plan.DebitTreeID = reference.TreeID : plan.CreditTreeID = account.TreeID
            End If
        Else
            plan.Kind = KindJournal
            If account.NaturalSide = 0 Then
                ' جانب غير معروف: لا يُخمَّن، ويُطلب تصنيف الحساب صراحة.
                Return Refuse("NATURAL_SIDE",
                    "لا يمكن تحديد جانب رصيد «" & account.Name & "» الطبيعي (مدين أو دائن) من تصنيف الحساب؛ " &
                    "صنّف الحساب من بطاقته ثم أعد المحاولة.")
            End If
            ' A positive amount moves the account toward its natural side. Example: a payable with
            ' natural side -1 and amount 200 gives (True) = (False), which is False, so the
            ' counter is debited and the payable credited. With amount -200 the payable is debited
            ' instead.
            If (amount > 0) = (account.NaturalSide > 0) Then
                plan.DebitTreeID = account.TreeID : plan.CreditTreeID = reference.TreeID
            Else
                plan.DebitTreeID = reference.TreeID : plan.CreditTreeID = account.TreeID
            End If
        End If

        ' Runs only after the sides are fixed, because the nature, project and ceiling rules
        ' depend on which account is debit and which is credit.
        Dim eligibility = CheckGeneralRules(c, tx, plan, payload, userNo, rights)
        If eligibility IsNot Nothing Then Return eligibility

        ' The book pickers may fill cost centres from the book, so they run before
        ' FinishCostCenters, which only fills sides still at 0 from the user's default.
        Dim picked = If(plan.Kind = KindJournal,
            PickJournalBook(c, tx, plan, payload, userNo, sessionBranchId, rights),
            PickReceiptBook(c, tx, plan, payload, userNo, sessionBranchId, rights))
        If picked IsNot Nothing Then Return picked
        picked = FinishCostCenters(c, tx, plan, userNo)
        If picked IsNot Nothing Then Return picked
        ' Accepted is set only here, so any earlier Refuse leaves it False.
        plan.Accepted = True
        Return plan
    End Function

    ''' <summary>
    ''' القواعد العامة: طبيعة الحسابين، مركز التكلفة، المشروع، وسقف التعامل في القبض والدفع.
    ''' </summary>
    Private Shared Function CheckGeneralRules(c As SqlConnection, tx As SqlTransaction,
                                              plan As SilaAccountTxnPlan,
                                              payload As SilaAccountTxnPayload,
                                              userNo As Long,
                                              rights As SilaAccountTxnRights) As SilaAccountTxnPlan
        ' PlanRow has already refused equal IDs, so matching on TreeID picks each side without
        ' ambiguity.
        Dim debit = If(plan.DebitTreeID = plan.Account.TreeID, plan.Account, plan.Counter)
        Dim credit = If(plan.CreditTreeID = plan.Account.TreeID, plan.Account, plan.Counter)
        ' IsMa and IsDa are enforced only for receipts, payments and transfers, and
        ' SkipAccountNature waives them.
        If plan.Kind <> KindJournal AndAlso Not rights.SkipAccountNature Then
            If Not debit.IsMa _
                Then Return Refuse("NATURE", "طبيعة الحساب «" & debit.Name & "» دائنة ولا يقبل الجانب المدين في هذا السطر.")
            If Not credit.IsDa _
                Then Return Refuse("NATURE", "طبيعة الحساب «" & credit.Name & "» مدينة ولا يقبل الجانب الدائن في هذا السطر.")
        End If

        ' مركز التكلفة المختار يجب أن يكون موجودًا.
        Dim costCenter = Math.Max(0L, payload.CostCenterID)
        ' A negative CostCenterID is treated as none. A positive one must match a non-deleted
        ' TblTreeCost row.
        If costCenter > 0 AndAlso Scalar(c, tx, "SELECT 1 FROM dbo.TblTreeCost WHERE TreeCostID=@id AND ISNULL(Del,0)<>1",
                                        "@id", costCenter) Is Nothing _
            Then Return Refuse("COST_CENTER", "مركز التكلفة المختار غير موجود.")
        ' Both sides get the same centre, or 0 when none was chosen; later steps replace a 0 from
        ' the book or the user's default.
        plan.DebitCostCenterID = costCenter : plan.CreditCostCenterID = costCenter

        ' A project item without a project is refused, but a project without an item is allowed.
        If payload.ProjectItemID > 0 AndAlso payload.ProjectID <= 0 _
            Then Return Refuse("PROJECT", "اختر المشروع قبل بنده.")

        ' الشركة التي تفرض المشروع: يلزم في حسابات الإيرادات والمصروفات.
        If payload.ProjectID <= 0 AndAlso CompanyFlag(c, tx, "UseProjects") AndAlso CompanyFlag(c, tx, "EnterProject") Then
            ' Both UseProjects and EnterProject must be set. Then either side whose class
            ' VelratoAccountClassifier counts as profit and loss needs a project.
            For Each side In {debit, credit}
                If VelratoAccountClassifier.IsProfitAndLoss(side.AccountClass) _
                    Then Return Refuse("PROJECT", "«" & side.Name & "» من الإيرادات أو المصروفات ويلزمه مشروع في هذه الشركة.")
            Next
        End If

        ' سقف التعامل ورصيد العميل للطرف غير النقدي في القبض والدفع.
        If (plan.Kind = KindReceipt OrElse plan.Kind = KindPayment) AndAlso Not rights.SkipMaxBalance Then
            ' In a receipt the debit side is the line's cash account, and in a payment the credit
            ' side is. So the checks below always apply to the counter account.
            Dim ordinary = If(plan.Kind = KindReceipt, credit, debit)
            Dim msg = CeilingMessage(c, tx, plan, ordinary)
            If msg <> "" Then Return Refuse("CEILING", msg)
            ' The ceiling rule runs before the restaurant rule, and only the first message is
            ' returned.
            msg = RestaurantMessage(c, tx, plan, ordinary)
            If msg <> "" Then Return Refuse("RESTAURANT", msg)
        End If
        Return Nothing
    End Function

    ''' <summary>سقف التعامل لمجموعة العملاء التي ينتمي إليها الحساب.</summary>
    Private Shared Function CeilingMessage(c As SqlConnection, tx As SqlTransaction,
                                           plan As SilaAccountTxnPlan,
                                           ordinary As SilaAccountTxnAccount) As String
        ' If either table or the limit column is missing, the ceiling check is skipped.
        If Not TableExists(c, tx, "TblCustomerGroupTree") OrElse
           Not TableExists(c, tx, "TblCustomerGroup") OrElse
           Not ColumnExists(c, tx, "TblCustomerGroup", "CustomerMaxMelsavel") Then Return ""
        ' Uses the linked group with the highest CustomerGroupID. Nothing comes back when the
        ' account is missing or deleted, has no group, or the group's limit is NULL.
        Dim q = Scalar(c, tx,
            "SELECT (SELECT CustomerMaxMelsavel FROM dbo.TblCustomerGroup WHERE CustomerGroupID=" &
            "(SELECT TOP(1) gt.CustomerGroupID FROM dbo.TblCustomerGroupTree gt " &
            "WHERE gt.TreeID=t.TreeID " &
            "ORDER BY gt.CustomerGroupID DESC)) " &
            "FROM dbo.TblTree t WHERE t.TreeID=@a AND ISNULL(t.Del,0)<>1", "@a", ordinary.TreeID)
        If q Is Nothing Then Return ""
        Dim ceiling = Dec(q)
        ' A ceiling of 0 means no limit, and the rate test keeps the division below from dividing
        ' by zero.
        If ceiling = 0 OrElse plan.Rate = 0 Then Return ""
        ' The balance is measured in the line's currency, as AccountBalance chooses it.
        Dim balance = AccountBalance(c, tx, ordinary.TreeID, plan.CurrID, plan.BaseCurrID)
        ' Example: a ceiling of 1000 at rate 4 gives 250. A payment is refused when the balance
        ' plus the amount goes above it. Only a negative ceiling is a floor: a receipt is refused
        ' when the balance minus the amount falls below it.
        Dim ceilingSar = ceiling / plan.Rate
        If (plan.Kind = KindReceipt AndAlso ceilingSar < 0 AndAlso (balance - plan.Magnitude) < ceilingSar) OrElse
           (plan.Kind = KindPayment AndAlso (balance + plan.Magnitude) > ceilingSar) _
            Then Return "السطر يتجاوز سقف التعامل المسموح لمجموعة «" & ordinary.Name & "»."
        Return ""
    End Function

    ''' <summary>
    ''' في شركات المطاعم: لا يُسمح بأن يصير رصيد العميل سالبًا بالقبض أو موجبًا بالدفع.
    ''' </summary>
    Private Shared Function RestaurantMessage(c As SqlConnection, tx As SqlTransaction,
                                              plan As SilaAccountTxnPlan,
                                              ordinary As SilaAccountTxnAccount) As String
        If Not CompanyFlag(c, tx, "SystemEdit_Resturant") Then Return ""
        Dim q = Table(c, tx,
            "SELECT ISNULL(" & SilaAccountCardMembership.ParentExpression(
                SilaAccountCardMembership.IsAvailable(c, tx), "t") & ",0) AS ParentID, " &
            "ISNULL(t.TreeMelsavel,0) AS Melsavel, " &
            "(SELECT TOP(1) ISNULL(TreeID_Customer,0) FROM dbo.TblTreeStatic ORDER BY IDNumber) AS CustomerRoot " &
            "FROM dbo.TblTree t WHERE t.TreeID=@a", "@a", ordinary.TreeID)
        ' An account that is not found gives no row, and so no restriction.
        If q.Rows.Count <> 1 Then Return ""
        ' القاعدة تخص الحسابات الواقعة مباشرة تحت جذر العملاء.
        Dim root = Dec(q.Rows(0)("CustomerRoot"))
        ' The rule is skipped when there is no customer root, or when the account is not a direct
        ' child of that root.
        If root <= 0 OrElse Dec(q.Rows(0)("ParentID")) <> root Then Return ""
        Dim symbol = If(plan.Kind = KindReceipt, "سالبًا", "موجبًا")
        ' The line is converted to base terms as Magnitude times Rate before being applied to
        ' TreeMelsavel. Example: a balance of 100 and a receipt of 30 at rate 4 give 100 - 120 =
        ' -20, which is refused. A payment of 30 on a balance of -150 gives -30, which passes.
        Dim newBalance = If(plan.Kind = KindReceipt, Dec(q.Rows(0)("Melsavel")) - plan.Magnitude * plan.Rate,
                                                     Dec(q.Rows(0)("Melsavel")) + plan.Magnitude * plan.Rate)
        If (plan.Kind = KindReceipt AndAlso newBalance < 0) OrElse
            (plan.Kind = KindPayment AndAlso newBalance > 0) _
            Then Return "السطر يجعل رصيد «" & ordinary.Name & "» " & symbol & " وهذا غير مسموح لك."
        Return ""
    End Function

    ''' <summary>رصيد الحساب بعملة النظام، أو صافي حركته المرحّلة بالعملة المختارة.</summary>
    Private Shared Function AccountBalance(c As SqlConnection, tx As SqlTransaction,
                                           treeId As Long, currencyId As Long,
                                           baseCurrencyId As Long) As Decimal
        ' In the base currency the stored TreeMelsavel is used. In any other currency it is the net
        ' Currma minus Currda of non-deleted lines in that currency, excluding lines with
        ' DocumentWait 1.
        If currencyId = baseCurrencyId Then
            ' A missing account row gives Nothing, and so a balance of 0.
            Return Dec(Scalar(c, tx, "SELECT ISNULL(TreeMelsavel,0) FROM dbo.TblTree WHERE TreeID=@a", "@a", treeId))
        End If
        ' SUM over no matching lines is NULL, which Dec turns into 0.
        Return Dec(Scalar(c, tx,
            "SELECT SUM(ISNULL(Currma,0)-ISNULL(Currda,0)) FROM dbo.TblQaid a " &
            "WHERE TreeID=@a AND CurrID=@c AND ISNULL(a.DocumentWait,0)<>1 AND ISNULL(a.Del,0)<>1",
            "@a", treeId, "@c", currencyId))
    End Function

    ''' <summary>
    ''' في الشركة التي تفرض مركز التكلفة: يُكمَل الناقص من مركز تكلفة المستخدم، وإلا يُرفض السطر.
    ''' </summary>
    Private Shared Function FinishCostCenters(c As SqlConnection, tx As SqlTransaction,
                                              plan As SilaAccountTxnPlan,
                                              userNo As Long) As SilaAccountTxnPlan
        ' Nothing changes when the company does not require cost centres, or when both sides
        ' already have one.
        If Not CompanyFlag(c, tx, "EnterTreeCost") OrElse
           (plan.DebitCostCenterID > 0 AndAlso plan.CreditCostCenterID > 0) Then Return Nothing
        Dim u = Table(c, tx, "SELECT ISNULL(TreeCostID,0) AS C FROM dbo.TblUser WHERE UserNo=@u", "@u", userNo)
        ' An unknown user or a NULL TreeCostID gives 0. Example: debit 7, credit 0 and a user
        ' default of 3 make the credit 3. With a default of 0 the line is refused below.
        Dim defaultCost = If(u.Rows.Count > 0, Num(u.Rows(0)("C")), 0L)
        If plan.DebitCostCenterID <= 0 Then plan.DebitCostCenterID = defaultCost
        If plan.CreditCostCenterID <= 0 Then plan.CreditCostCenterID = defaultCost
        If plan.DebitCostCenterID <= 0 OrElse plan.CreditCostCenterID <= 0 _
            Then Return Refuse("COST_CENTER", "مركز التكلفة مطلوب في هذه الشركة؛ اختره في عمود «مركز التكلفة».")
        Return Nothing
    End Function

#End Region

#Region "أحكام الدفتر"

    ''' <summary>
    ''' Collects a book's positive account roots for one side. An empty list means the book does not
    ''' restrict that side.
    ''' </summary>
    Private Shared Function RootsOf(book As DataRow, first As String, second As String) As List(Of Long)
        Dim roots As New List(Of Long)
        For Each columnName In {first, second}
            Dim v = Num(book(columnName))
            If v > 0 Then roots.Add(v)
        Next
        Return roots
    End Function

    ''' <summary>
    ''' دفتر إيصال يناسب السطر: المفضل أولًا ثم بترتيب الرقم، وأول دفتر مناسب ترقيمه صالح.
    ''' </summary>
    Private Shared Function PickReceiptBook(c As SqlConnection, tx As SqlTransaction,
                                            plan As SilaAccountTxnPlan,
                                            payload As SilaAccountTxnPayload,
                                            userNo As Long, sessionBranchId As Long,
                                            rights As SilaAccountTxnRights) As SilaAccountTxnPlan

        ' ReceiptKinds covers receipts, payments and transfers alike.
        If Not rights.ReceiptKinds.Contains(plan.Kind) _
            Then Return Refuse("RIGHTS", "ليس لديك صلاحية إنشاء " & KindCaption(plan.Kind) & " (الإنشاء والاعتماد).")

        Dim books = LoadBooks(c, tx, userNo, sessionBranchId, {plan.Kind})
        If books.Rows.Count = 0 _
            Then Return Refuse("NO_BOOK", "لا يوجد دفتر " & KindCaption(plan.Kind) &
                                          " مسموح لك بالعمل عليه؛ أنشئ دفترًا أو امنح مجموعتك صلاحيته.")

        ' The user's preferred book is tried first, then the rest by ascending SheetID; this
        ' replaces the branch and display order from LoadBooks.
        Dim orderedBooks = books.Rows.Cast(Of DataRow)().
            OrderBy(Function(b) If(Num(b("SheetID")) = payload.PreferredSheetID, 0, 1)).
            ThenBy(Function(b) Num(b("SheetID"))).ToList()

        ' Only the reason from the last rejected book survives into the final refusal message.
        Dim lastMisfit As String = ""
        For Each bookRow In orderedBooks
            Dim misfit = BookMisfit(bookRow, plan, rights)
            If misfit <> "" Then
                lastMisfit = misfit
            ElseIf Not IsSafeNumberTable(Txt(bookRow("TblNoName")), "TblEsal") Then
                lastMisfit = "جدول ترقيم الدفتر «" & Txt(bookRow("SheetName")) & "» غير صالح."
            Else
                plan.SheetID = Num(bookRow("SheetID"))
                plan.SheetName = Txt(bookRow("SheetName"))
                plan.NumberTable = Txt(bookRow("TblNoName"))
                ' مراكز تكلفة الدفتر حين لم يختر المستخدم مركزًا.
                If payload.CostCenterID <= 0 AndAlso plan.DebitCostCenterID <= 0 Then
                    plan.DebitCostCenterID = Num(bookRow("EsalTreeCostID_ma"))
                    plan.CreditCostCenterID = Num(bookRow("EsalTreeCostID_da"))
                End If
                Return Nothing
            End If
        Next
        Return Refuse("NO_BOOK", "لا يوجد دفتر " & KindCaption(plan.Kind) &
                                 " يناسب هذا السطر. " & lastMisfit)
    End Function

    ''' <summary>اسم جدول ترقيم آمن: يبدأ بالبادئة ولا يحوي إلا حروفًا لاتينية وأرقامًا وشرطة سفلية.</summary>
    Private Shared Function IsSafeNumberTable(name As String, prefix As String) As Boolean
        ' The prefix goes into the pattern as given, and the name must be longer than the prefix.
        ' Example with TblEsal: TblEsal2 passes, while TblEsal alone and TblEsal-2 fail.
        Return Regex.IsMatch(If(name, ""), "^" & prefix & "[A-Za-z0-9_]*$") AndAlso
               (If(name, "").Length > prefix.Length)
    End Function

    ''' <summary>
    ''' سبب عدم مناسبة الدفتر للسطر (جذور الحسابات، العملة، الخزينة)، أو نص فارغ إن ناسبه.
    ''' </summary>
    Private Shared Function BookMisfit(book As DataRow, plan As SilaAccountTxnPlan,
                                       rights As SilaAccountTxnRights) As String
        ' Roots are matched against the account's direct ParentID only, unlike IsCashOrBank, which
        ' walks every ancestor.
        Dim debitRoots = RootsOf(book, "EsalTreeID_ma", "EsalTreeID_ma2")
        Dim creditRoots = RootsOf(book, "EsalTreeID_da", "EsalTreeID_da2")
        Dim debitSide = If(plan.DebitTreeID = plan.Account.TreeID, plan.Account, plan.Counter)
        Dim creditSide = If(plan.CreditTreeID = plan.Account.TreeID, plan.Account, plan.Counter)
        If debitRoots.Count > 0 AndAlso Not debitRoots.Contains(debitSide.ParentID) Then
            ' A cash or bank account listed in OwnCashIds is accepted on this side even when it
            ' lies outside the book's roots.
            If Not (debitSide.IsCashBank AndAlso rights.OwnCashIds.Contains(debitSide.TreeID)) _
                Then Return "الحساب «" & debitSide.Name & "» ليس ضمن الحسابات المسموحة في الجانب المدين من دفتر «" &
                            Txt(book("SheetName")) & "»."
        End If
        If creditRoots.Count > 0 AndAlso Not creditRoots.Contains(creditSide.ParentID) Then
            If Not (creditSide.IsCashBank AndAlso rights.OwnCashIds.Contains(creditSide.TreeID)) _
                Then Return "الحساب «" & creditSide.Name & "» ليس ضمن الحسابات المسموحة في الجانب الدائن من دفتر «" &
                            Txt(book("SheetName")) & "»."
        End If
        ' An EsalCurrID of 0 means the book accepts any currency.
        Dim currLock As Long = Num(book("EsalCurrID"))
        If currLock > 0 AndAlso currLock <> plan.CurrID Then _
            Return "الدفتر «" & Txt(book("SheetName")) & "» مقفل على عملة أخرى."
        ' With OwnCashOnly, every cash or bank side must be in OwnCashIds, whatever the book's
        ' roots allow.
        If rights.OwnCashOnly Then
            ' لا يعمل المستخدم إلا على خزنته أو بطاقته.
            For Each side In {debitSide, creditSide}
                If side.IsCashBank AndAlso Not rights.OwnCashIds.Contains(side.TreeID) _
                    Then Return "ليس لديك صلاحية تغيير الخزينة؛ تعمل على صندوقك أو بطاقتك فقط."
            Next
        End If
        Return ""
    End Function

    ''' <summary>دفتر القيود: المفضل أولًا، وإلا أول دفتر متاح.</summary>
    Private Shared Function PickJournalBook(c As SqlConnection, tx As SqlTransaction,
                                            plan As SilaAccountTxnPlan,
                                            payload As SilaAccountTxnPayload,
                                            userNo As Long, sessionBranchId As Long,
                                            rights As SilaAccountTxnRights) As SilaAccountTxnPlan
        ' CanJournal governs journals, while ReceiptKinds governs the other three kinds.
        If Not rights.CanJournal Then Return Refuse("RIGHTS", "ليس لديك صلاحية إنشاء القيود.")
        Dim books = LoadBooks(c, tx, userNo, sessionBranchId, {KindJournal})
        If books.Rows.Count = 0 _
            Then Return Refuse("NO_BOOK", "لا يوجد دفتر قيود مسموح لك بالعمل عليه؛ أنشئ دفترًا أو امنح مجموعتك صلاحيته.")
        ' Only the first book after sorting is used, with no search for a fitting one. So if that
        ' book's number table fails the test, the line is refused.
        Dim row = books.Rows.Cast(Of DataRow)().
            OrderBy(Function(b) If(Num(b("SheetID")) = payload.PreferredSheetID, 0, 1)).
            ThenBy(Function(b) Num(b("SheetID"))).First()
        ' A journal number table needs only the Tbl prefix followed by at least one more letter,
        ' digit or underscore.
        If Not IsSafeNumberTable(Txt(row("TblNoName")), "Tbl") _
            Then Return Refuse("NO_BOOK", "جدول ترقيم دفتر القيود «" & Txt(row("SheetName")) & "» غير صالح.")
        plan.SheetID = Num(row("SheetID"))
        plan.SheetName = Txt(row("SheetName"))
        plan.NumberTable = Txt(row("TblNoName"))
        ' مركز تكلفة الدفتر حين لم يختر المستخدم مركزًا.
        If payload.CostCenterID <= 0 AndAlso plan.DebitCostCenterID <= 0 Then
            ' A single journal cost centre is applied to both lines.
            plan.DebitCostCenterID = Num(row("QaidTreeCostID"))
            plan.CreditCostCenterID = plan.DebitCostCenterID
        End If
        Return Nothing
    End Function

#End Region

#Region "تأكيد الحركة"

    ''' <summary>تمثيل ثابت للسطر، لبصمة منع التكرار.</summary>
    Friend Shared Function CanonicalPayload(payload As SilaAccountTxnPayload, userNo As Long) As String
        ' Field order and formats are fixed, so the same line always yields the same string, and
        ' the v1 tag marks this layout. ShiftID and PreferredSheetID are left out, so changing
        ' only those does not count as a different line.
        Dim d As String = "|"
        ' The amount and rate are rounded as PlanRow rounds them and written with fixed decimals,
        ' so 12.5 becomes 12.500 and a rate of 3.75 becomes 3.7500. The note goes through Txt, so
        ' differences in spacing do not change the string.
        Return String.Join(d, {
            "v1",
            payload.AccountTreeID.ToString(CultureInfo.InvariantCulture),
            payload.CounterTreeID.ToString(CultureInfo.InvariantCulture),
            payload.TxnDate.Date.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture),
            Decimal.Round(payload.Amount, 3, MidpointRounding.AwayFromZero).ToString("0.000", CultureInfo.InvariantCulture),
            Txt(payload.Note),
            payload.CurrID.ToString(CultureInfo.InvariantCulture),
            Decimal.Round(payload.CurrSarf, 4, MidpointRounding.AwayFromZero).ToString("0.0000", CultureInfo.InvariantCulture),
            payload.CostCenterID.ToString(CultureInfo.InvariantCulture),
            payload.ProjectID.ToString(CultureInfo.InvariantCulture),
            payload.ProjectItemID.ToString(CultureInfo.InvariantCulture),
            payload.BranchID.ToString(CultureInfo.InvariantCulture),
            userNo.ToString(CultureInfo.InvariantCulture)})
    End Function

    ''' <summary>تأكيد سطر واحد في معاملة مستقلة؛ فشل سطر لا يمنع غيره.</summary>
    Friend Shared Function ConfirmRow(cs As String, payload As SilaAccountTxnPayload,
                                      userNo As Long, sessionBranchId As Long,
                                      rights As SilaAccountTxnRights) As SilaAccountTxnResult
        ' RowUuid is echoed back whenever a payload exists, so the caller can match each result to
        ' its row.
        Dim result As New SilaAccountTxnResult With {
            .RowUuid = If(payload Is Nothing, Guid.Empty, payload.RowUuid)}
        ' An empty RowUuid is refused, because the link table is keyed on it.
        If payload Is Nothing OrElse payload.RowUuid = Guid.Empty Then
            result.Code = "UUID" : result.Message = "السطر بلا معرّف؛ أعد فتح الشاشة." : Return result
        End If
        ' This flag is set just before Commit. So an exception from Commit itself is reported as
        ' COMMIT_UNKNOWN, and no rollback is attempted.
        Dim committed As Boolean = False
        Try
            Using c As New SqlConnection(cs)
                c.Open()
                ' The schema is checked before any planning, so an outdated database refuses the
                ' line with nothing written.
                If Not TableExists(c, Nothing, "TblAccountTransaction") Then
                    result.Code = "SCHEMA"
                    result.Message = "تحتاج قاعدة البيانات إلى تحديث لمعاملات الحساب؛ أعد تسجيل الدخول بعد تحديث البرنامج."
                    Return result
                End If
                ' سطر مؤكَّد من قبل يعيد مستنده نفسه.
                Dim canonical = CanonicalPayload(payload, userNo)
                ' This lookup runs before planning. An already confirmed line therefore returns
                ' its document even if its accounts or rights would now be refused, and changed
                ' content under the same RowUuid returns a conflict.
                Dim already = ExistingRecord(c, Nothing, payload.RowUuid, canonical)
                If already IsNot Nothing Then Return already
                Dim plan = PlanRow(c, Nothing, cs, payload, userNo, sessionBranchId, rights)
                If Not plan.Accepted Then
                    result.Code = plan.Code : result.Message = plan.Message : Return result
                End If
                If plan.Kind = KindJournal Then
                    ' جهاز ترقيم القيود يُجهَّز قبل فتح المعاملة.
                    Dim allocNote = New SilaQaidFirstLineCommitService(cs).EnsureAllocator(c)
                    If allocNote <> "" Then
                        result.Code = "ALLOCATOR"
                        result.Message = JournalMessage(allocNote, "")
                        Return result
                    End If
                End If
                ' المستند والسجل في معاملة واحدة متسلسلة: كله أو لا شيء.
                Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                    Try
                        ' تأكيد متزامن للسطر نفسه.
                        Dim raced = ExistingRecord(c, tx, payload.RowUuid, canonical)
                        ' The first lookup ran outside the transaction, so it is repeated here
                        ' under locks.
                        If raced IsNot Nothing Then tx.Rollback() : Return raced
                        Dim saved = If(plan.Kind = KindJournal,
                            SaveJournal(c, tx, plan, payload, userNo),
                            SaveReceipt(c, tx, plan, payload, userNo))
                        ' A failed save rolls back whatever the save path had written.
                        If Not saved.Succeeded Then tx.Rollback() : Return saved
                        ' The link row is written in the same transaction as the document, so
                        ' either both are saved or neither is.
                        RecordRow(c, tx, payload, canonical, plan, saved, userNo)
                        committed = True
                        tx.Commit()
                        saved.RowUuid = payload.RowUuid
                        Return saved
                    Catch
                        ' Rollback is tried only before commit. A null Connection means the
                        ' transaction has already ended, and an error from Rollback is swallowed
                        ' so the original exception is rethrown.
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
            result.Succeeded = False
            ' خطأ أثناء الإقرار نفسه: قد يكون السطر حُفظ، وإعادة التأكيد تعيد المستند نفسه.
            result.Code = If(committed, "COMMIT_UNKNOWN", ErrorCode(ex))
            result.Message = If(committed, "لم يصل تأكيد الحفظ وقد يكون السطر حُفظ؛ اضغط «تأكيد» مرة أخرى فيُعاد المستند نفسه دون تكرار.",
                                ErrorMessage(ex))
        End Try
        Return result
    End Function

    ''' <summary>تأكيد عدة أسطر، كل سطر على حدة.</summary>
    Friend Shared Function ConfirmRows(cs As String, payloads As IEnumerable(Of SilaAccountTxnPayload),
                                       userNo As Long, sessionBranchId As Long,
                                       rights As SilaAccountTxnRights) As List(Of SilaAccountTxnResult)
        Dim results As New List(Of SilaAccountTxnResult)
        ' Rows run one after another, each with its own connection and transaction. Results keep
        ' the input order, and a failed row does not stop the rest.
        For Each payload In payloads
            results.Add(ConfirmRow(cs, payload, userNo, sessionBranchId, rights))
        Next
        Return results
    End Function

    ''' <summary>تأكيد سطر داخل اتصال ومعاملة يملكهما المستدعي.</summary>
    Friend Shared Function ConfirmRowWithin(c As SqlConnection, tx As SqlTransaction, cs As String,
                                            payload As SilaAccountTxnPayload,
                                            userNo As Long, sessionBranchId As Long,
                                            rights As SilaAccountTxnRights) As SilaAccountTxnResult
        ' Follows the same steps as ConfirmRow, but on the caller's connection and transaction.
        ' Nothing is committed or rolled back here, so after a refusal or a failed save the caller
        ' decides what to do with the transaction.
        Dim result As New SilaAccountTxnResult With {.RowUuid = If(payload Is Nothing, Guid.Empty, payload.RowUuid)}
        If payload Is Nothing OrElse payload.RowUuid = Guid.Empty Then
            result.Code = "UUID" : result.Message = "السطر بلا معرّف؛ أعد فتح الشاشة." : Return result
        End If
        If Not TableExists(c, tx, "TblAccountTransaction") Then
            result.Code = "SCHEMA"
            result.Message = "تحتاج قاعدة البيانات إلى تحديث لمعاملات الحساب؛ أعد تسجيل الدخول بعد تحديث البرنامج."
            Return result
        End If
        Dim canonical = CanonicalPayload(payload, userNo)
        Dim already = ExistingRecord(c, tx, payload.RowUuid, canonical)
        If already IsNot Nothing Then Return already
        Dim plan = PlanRow(c, tx, cs, payload, userNo, sessionBranchId, rights)
        If Not plan.Accepted Then
            result.Code = plan.Code : result.Message = plan.Message : Return result
        End If
        ' Unlike ConfirmRow, this only verifies the allocator procedure and does not prepare it.
        If plan.Kind = KindJournal AndAlso Not AllocatorReady(c, tx) Then
            result.Code = "ALLOCATOR"
            result.Message = JournalMessage("SEQUENCE_SETUP_REQUIRED", "")
            Return result
        End If
        Dim saved = If(plan.Kind = KindJournal,
            SaveJournal(c, tx, plan, payload, userNo),
            SaveReceipt(c, tx, plan, payload, userNo))
        If Not saved.Succeeded Then Return saved
        RecordRow(c, tx, payload, canonical, plan, saved, userNo)
        saved.RowUuid = payload.RowUuid
        Return saved
    End Function

    ''' <summary>
    ''' هل إجراء ترقيم القيود موجود وقابل للتنفيذ على الاتصال المعطى، بلا تركيبه.
    ''' </summary>
    Private Shared Function AllocatorReady(c As SqlConnection, tx As SqlTransaction) As Boolean
        ' Returns 1 only when dbo.SilaQaidAllocateNumber exists as a procedure, the current login
        ' may execute it, and it has an output parameter named @AllocatedNumber.
        Return Num(Scalar(c, tx,
            "SELECT CASE WHEN OBJECT_ID(N'dbo.SilaQaidAllocateNumber',N'P') IS NOT NULL " &
            "AND HAS_PERMS_BY_NAME(N'dbo.SilaQaidAllocateNumber',N'OBJECT',N'EXECUTE')=1 " &
            "AND EXISTS(SELECT 1 FROM sys.parameters WHERE object_id=OBJECT_ID(N'dbo.SilaQaidAllocateNumber') " &
            "AND name=N'@AllocatedNumber' AND is_output=1) THEN 1 ELSE 0 END")) = 1
    End Function

    ''' <summary>
    ''' السطر المؤكَّد سابقًا بالمعرّف نفسه: يعيد مستنده إن طابقت البصمة، وإلا تعارضًا.
    ''' </summary>
    Private Shared Function ExistingRecord(c As SqlConnection, tx As SqlTransaction,
                                           rowUuid As Guid, canonical As String) As SilaAccountTxnResult
        ' SQL Server hashes the new canonical text with the same HASHBYTES call RecordRow uses, so
        ' equal payloads give equal bytes. UPDLOCK, HOLDLOCK keeps the key locked until the
        ' enclosing transaction ends; with no transaction the lock lasts only for this statement.
        Dim rows = Table(c, tx,
            "SELECT PayloadHash, HASHBYTES('SHA2_256',@payload) AS NewHash, RowKind, SheetID, DocumentID, " &
            "QaidID FROM dbo.TblAccountTransaction WITH (UPDLOCK,HOLDLOCK) WHERE RowUuid=@u",
            "@u", rowUuid, "@payload", canonical)
        If rows.Rows.Count = 0 Then Return Nothing
        Dim r = rows.Rows(0)
        ' Compares the stored and the new SHA-256 hashes byte by byte in .NET.
        Dim same = SequenceEqual(DirectCast(r("PayloadHash"), Byte()), DirectCast(r("NewHash"), Byte()))
        Dim result As New SilaAccountTxnResult With {.RowUuid = rowUuid}
        ' The same RowUuid with different content is reported as a conflict and is never saved
        ' again.
        If Not same Then
            result.Conflict = True : result.Code = "UUID_CONFLICT"
            result.Message = "هذا السطر أُكّد من قبل بقيم مختلفة؛ لا يُعاد تأكيده بقيم جديدة. أضف سطرًا جديدًا."
            Return result
        End If
        ' A match is reported as success with AlreadyConfirmed set. The kind, book, document and
        ' entry IDs are read from the link row.
        result.Succeeded = True : result.AlreadyConfirmed = True : result.Code = "ALREADY"
        result.Kind = CInt(Num(r("RowKind"))) : result.SheetID = Num(r("SheetID"))
        result.DocumentID = Num(r("DocumentID")) : result.QaidID = Num(r("QaidID"))
        ' The document number is read fresh from TblQaidNo by QaidID, and a missing row gives an
        ' empty number.
        result.DocumentNo = Txt(Scalar(c, tx, "SELECT DocumentNo FROM dbo.TblQaidNo WHERE QaidID=@q",
                                       "@q", result.QaidID))
        result.Message = "السطر مؤكَّد من قبل؛ أُعيد مستنده نفسه."
        Return result
    End Function

    ''' <summary>
    ''' Returns False when either array is Nothing or the lengths differ; otherwise every byte must
    ''' match.
    ''' </summary>
    Private Shared Function SequenceEqual(a As Byte(), b As Byte()) As Boolean
        If a Is Nothing OrElse b Is Nothing OrElse a.Length <> b.Length Then Return False
        For i = 0 To a.Length - 1
            If a(i) <> b(i) Then Return False
        Next
        Return True
    End Function

    ''' <summary>تسجيل السطر في سجل الربط داخل معاملة حفظ المستند.</summary>
    Private Shared Sub RecordRow(c As SqlConnection, tx As SqlTransaction,
                                 payload As SilaAccountTxnPayload, canonical As String,
                                 plan As SilaAccountTxnPlan, saved As SilaAccountTxnResult,
                                 userNo As Long)
        ' DateTime.Now is the application machine's local clock, split below into SaveDate and
        ' SaveTime.
        Dim now = DateTime.Now
        ' The amount is stored with its sign and rounded to 3 places, as in CanonicalPayload, and
        ' RowKind is the plan's kind as a byte. The hash comes from the same canonical text that
        ' ExistingRecord hashes.
        Run(c, tx,
            "INSERT INTO dbo.TblAccountTransaction(RowUuid,PayloadHash,AccountTreeID,RowKind,SheetID,DocumentID," &
            "QaidID,TxnDate,Amount,CurrID,UserNo,SaveUser,SaveDate,SaveTime,Del) VALUES(@u,HASHBYTES('SHA2_256',@payload),@a,@k,@s,@d," &
            "@q,@date,@amount,@cur,@user,@user,@sd,@st,0)",
            "@u", payload.RowUuid, "@payload", canonical,
            "@a", payload.AccountTreeID, "@k", CByte(plan.Kind), "@s", saved.SheetID,
            "@d", saved.DocumentID, "@q", saved.QaidID, "@date", payload.TxnDate.Date,
            "@amount", Decimal.Round(payload.Amount, 3, MidpointRounding.AwayFromZero),
            "@cur", plan.CurrID, "@user", userNo,
            "@sd", now.Date, "@st", now.TimeOfDay)
    End Sub

    ''' <summary>
    ''' تسجيل سطر في سجل الربط لمستند محفوظ مسبقًا، ببصمة جاهزة. يعيد False إن كان
    ''' المعرّف مسجلًا أو تعذر تحديد الحساب.
    ''' </summary>
    Friend Shared Function RecordReplayedRow(c As SqlConnection, tx As SqlTransaction,
                                             rowUuid As Guid, payloadHash As Byte(),
                                             accountTreeId As Long, debitSide As Boolean,
                                             rowKind As Integer, sheetId As Long,
                                             documentId As Long, qaidId As Long,
                                             txnDate As Date, amount As Decimal,
                                             currId As Long, userNo As Long) As Boolean
        ' The hash must be exactly 32 bytes, the SHA-256 length used elsewhere in this class. An
        ' empty RowUuid or a documentId of 0 or less also returns False.
        If rowUuid = Guid.Empty OrElse payloadHash Is Nothing OrElse payloadHash.Length <> 32 OrElse
           documentId <= 0 Then Return False
        ' The batch returns 0 when the link table is missing, when the RowUuid is already
        ' recorded, or when no account is found. With accountTreeId 0, kind 11 takes the TreeID of
        ' the lowest-IDNumber live TblQaid line that has a non-zero amount on the requested side.
        ' Other kinds read TreeID_ma or TreeID_da from the TblEsal row matching documentId and
        ' sheetId. Only a positive account reaches the insert, which returns 1.
        Dim now = DateTime.Now
        ' الحساب من السطر، وإلا من القيد أو الإيصال حسب الجانب.
        Return Num(Scalar(c, tx,
            "IF OBJECT_ID(N'dbo.TblAccountTransaction',N'U') IS NULL OR EXISTS(" &
            "SELECT 1 FROM dbo.TblAccountTransaction WITH (UPDLOCK,HOLDLOCK) WHERE RowUuid=@u) " &
            "SELECT CONVERT(int,0) ELSE BEGIN " &
            "DECLARE @a bigint=@acc; " &
            "IF @a<=0 AND @k=11 SELECT TOP(1) @a=q.TreeID FROM dbo.TblQaid q " &
            "WHERE q.QaidID=@q AND ISNULL(q.Del,0)=0 AND " &
            "((@debit=1 AND (ISNULL(q.ma,0)<>0 OR ISNULL(q.Currma,0)<>0)) OR " &
            "(@debit=0 AND (ISNULL(q.da,0)<>0 OR ISNULL(q.Currda,0)<>0))) ORDER BY q.IDNumber; " &
            "IF @a<=0 AND @k<>11 " &
            "SELECT @a=CASE WHEN @debit=1 THEN e.TreeID_ma ELSE e.TreeID_da END " &
            "FROM dbo.TblEsal e WHERE e.EsalID=@d AND e.DocumentType=@s; " &
            "IF ISNULL(@a,0)<=0 SELECT CONVERT(int,0) ELSE BEGIN " &
            "INSERT INTO dbo.TblAccountTransaction(RowUuid,PayloadHash,AccountTreeID,RowKind,SheetID,DocumentID," &
            "QaidID,TxnDate,Amount,CurrID,UserNo,SaveUser,SaveDate,SaveTime,Del)" &
            " VALUES(@u,@h,@a,@k,@s,@d,@q,@date,@amount,@cur,@user,@user,@sd,@st,0); " &
            "SELECT CONVERT(int,1) END END",
            "@u", rowUuid, "@h", payloadHash, "@acc", Math.Max(0L, accountTreeId),
            "@debit", debitSide, "@k", CByte(rowKind), "@s", sheetId, "@d", documentId,
            "@q", qaidId, "@date", txnDate.Date,
            "@amount", Decimal.Round(amount, 3, MidpointRounding.AwayFromZero),
            "@cur", If(currId > 0, CObj(currId), DBNull.Value), "@user", userNo,
            "@sd", now.Date, "@st", now.TimeOfDay)) = 1
    End Function

    ''' <summary>حفظ الإيصال عبر مسار حفظ الإيصالات القائم.</summary>
    Private Shared Function SaveReceipt(c As SqlConnection, tx As SqlTransaction,
                                        plan As SilaAccountTxnPlan,
                                        payload As SilaAccountTxnPayload,
                                        userNo As Long) As SilaAccountTxnResult
        ' Maps the plan onto the receipt save path: Magnitude as the positive amount, no discount,
        ' an empty DocumentNo, and the debit centre also used as CostCenterId. CInt on an ID
        ' outside the Int32 range throws OverflowException, which ConfirmRow reports through
        ' ErrorCode.
        Dim draft As New SilaReceiptImportDraft With {
            .SheetId = CInt(plan.SheetID),
            .SheetName = plan.SheetName,
            .SheetTblNoName = plan.NumberTable,
            .FormTypeNumber = plan.Kind,
            .DebitAccountId = CInt(plan.DebitTreeID),
            .CreditAccountId = CInt(plan.CreditTreeID),
            .Amount = plan.Magnitude,
            .Discount = 0D,
            .CurrID = CInt(plan.CurrID),
            .CurrSarf = plan.Rate,
            .CostCenterId = CInt(plan.DebitCostCenterID),
            .DebitCostCenterId = CInt(plan.DebitCostCenterID),
            .CreditCostCenterId = CInt(plan.CreditCostCenterID),
            .Note = Txt(payload.Note),
            .DocumentDate = payload.TxnDate.Date,
            .DocumentNo = "",
            .ProjectID = payload.ProjectID,
            .ProjectItemID = payload.ProjectItemID,
            .BranchID = payload.BranchID}
        ' The currency values are applied after the receipt exists, using the QaidID and EsalID it
        ' returned.
        Dim saved = SilaReceiptEntryService.SaveWebReceipt(c, tx, draft, CInt(userNo), payload.ShiftID, Nothing, False, Nothing)
        SilaReceiptEntryService.ApplyWebReceiptCurrency(c, tx, draft,
            saved.QaidID, saved.EsalID, CInt(plan.BaseCurrID), plan.CurrencyLicensed, Nothing)
        ' The result's SheetID is the saved receipt's DocumentType and its DocumentID is the
        ' EsalID; the message carries the assigned number.
        Return New SilaAccountTxnResult With {
            .Succeeded = True, .Kind = plan.Kind, .SheetID = saved.DocumentType, .DocumentID = saved.EsalID,
            .QaidID = saved.QaidID, .DocumentNo = saved.DocumentNo,
            .Message = KindCaption(plan.Kind) & " رقم " & saved.DocumentNo & "."}
    End Function

    ''' <summary>
    ''' Saves the line as a two-line journal entry through JournalCommit. Failures come back as a
    ''' result rather than an exception, and ConfirmRow then rolls back.
    ''' </summary>
    Private Shared Function SaveJournal(c As SqlConnection, tx As SqlTransaction,
                                        plan As SilaAccountTxnPlan,
                                        payload As SilaAccountTxnPayload,
                                        userNo As Long) As SilaAccountTxnResult
        Dim now = DateTime.Now
        ' DocumentType is the chosen book's SheetID, and the entry is marked as neither first nor
        ' last, with no rollover. Cost-centre requirements were already applied by
        ' FinishCostCenters during planning.
        Dim request As New SilaQaidFirstLineCommitRequest With {
            .NumberTableName = plan.NumberTable, .BranchID = payload.BranchID,
            .DocumentType = plan.SheetID, .DocumentDate = payload.TxnDate.Date,
            .QaidNote = Txt(payload.Note), .DocumentNo = "",
            .SaveUser = userNo, .SaveDate = now.Date, .SaveTime = now.TimeOfDay,
            .ShiftID = payload.ShiftID, .IsQaidFirst = 0, .IsQaidLast = 0, .RolloverID = 0,
            .ValidationContext = New VelratoQaidLineValidationContext With {
                .DefaultCurrencyID = plan.BaseCurrID, .DefaultCurrencyName = "",
                .RequireCostCenter = False, .CanEdit = True}}
        ' سطران: مدين ودائن بالقيمة نفسها.
        Dim lines As New List(Of VelratoQaidLineDraft) From {
            JournalLine(plan, payload, plan.DebitTreeID, plan.DebitCostCenterID, isDebit:=True),
            JournalLine(plan, payload, plan.CreditTreeID, plan.CreditCostCenterID, isDebit:=False)}
        Dim committed = JournalCommit(request, lines, c, tx)
        If committed Is Nothing OrElse Not committed.Succeeded Then
            ' No result at all is reported as UNKNOWN, and JournalMessage turns the code into user
            ' text.
            Dim errCode = If(committed Is Nothing, "UNKNOWN", committed.ErrorCode)
            Return New SilaAccountTxnResult With {
                .Succeeded = False, .Code = errCode, .Message = JournalMessage(errCode, If(committed Is Nothing, "", committed.ErrorMessage))}
        End If
        ' DocumentID is the commit result's QaidMalyID. The message says the entry is unposted
        ' because its lines carry DocumentWait 1.
        Return New SilaAccountTxnResult With {
            .Succeeded = True, .Kind = KindJournal, .SheetID = plan.SheetID, .DocumentID = committed.QaidMalyID,
            .QaidID = committed.QaidID, .DocumentNo = committed.DocumentNo,
            .Message = "قيد رقم " & committed.DocumentNo & " (غير مرحّل؛ رحّله من شاشة القيد بعد المراجعة)."}
    End Function

    ''' <summary>
    ''' حفظ القيد بالبديل المضبوط في JournalCommitter إن وُجد، وإلا بمسار حفظ القيود المعتاد.
    ''' </summary>
    Private Shared Function JournalCommit(request As SilaQaidFirstLineCommitRequest,
                                          lines As IList(Of VelratoQaidLineDraft),
                                          c As SqlConnection, tx As SqlTransaction) As SilaQaidBatchCommitResult
        ' The shared field is read once into a local, so a change between the test and the call
        ' cannot leave it null. A replacement must return a SilaQaidBatchCommitResult, or
        ' DirectCast throws.
        Dim committer = JournalCommitter
        If committer IsNot Nothing Then
            Return DirectCast(committer(request, lines, c, tx), SilaQaidBatchCommitResult)
        End If
        Return SilaQaidFirstLineCommitService.CommitBatch(request, lines, c, tx)
    End Function

    Private Shared Function JournalLine(plan As SilaAccountTxnPlan,
                                        payload As SilaAccountTxnPayload,
                                        treeId As Long, costCenter As Long,
                                        isDebit As Boolean) As VelratoQaidLineDraft
        ' DocumentWait 1 saves the line unposted. The amounts go in the currency columns, with the
        ' plan's currency and rate.
        Dim l As New VelratoQaidLineDraft With {
            .TreeID = treeId, .TreeCostID = costCenter,
            .ProjectID = payload.ProjectID, .ProjectItemID = payload.ProjectItemID,
            .CurrID = plan.CurrID, .CurrSarf = plan.Rate,
            .Note = Txt(payload.Note), .DocumentWait = 1}
        ' Exactly one of Currma or Currda gets the positive magnitude, so the debit line and the
        ' credit line balance.
        If isDebit Then l.Currma = plan.Magnitude Else l.Currda = plan.Magnitude
        Return l
    End Function

    ''' <summary>
    ''' نص المستخدم لرمز خطأ حفظ القيد؛ ما لم يُعرَّف هنا يُترجم بملف استيراد أسطر القيود.
    ''' </summary>
    Friend Shared Function JournalMessage(code As String, message As String) As String
        ' A Nothing code is treated as empty and passed on to the import profile together with the
        ' message.
        Select Case If(code, "")
            Case "AUTHORITY_NOT_AVAILABLE" : Return "تعذر تثبيت هوية المستخدم الحالي لحفظ القيد؛ أعد تسجيل الدخول."
            Case "PERMISSION_DENIED" : Return "ليس لديك صلاحية إنشاء قيد في هذا الدفتر."
            Case "INVALID_BRANCH" : Return "الفرع الحالي غير صالح لحفظ القيد."
            Case "BATCH_CHANGED_DURING_SAVE", "HEADER_VERIFY" : Return "تغير القيد أثناء الحفظ؛ لم يُحفظ شيء. أعد المحاولة."
            Case Else : Return SilaQaidLinesImportProfile.ArabicFor(code, message)
        End Select
    End Function

    ''' <summary>رمز ثابت للعطل: رمز الرفض، أو رقم خطأ SQL، أو الرسالة إن بدأت بـ WEB_ أو STORE_، وإلا ERROR.</summary>
    Friend Shared Function ErrorCode(ex As Exception) As String
        ' Order of precedence: a SilaWebRejection's own code, then SQL_ plus the SQL error number,
        ' then a message starting with WEB_ or STORE_ (compared case-sensitively), otherwise
        ' ERROR. Example: a deadlock with SQL error 1205 gives SQL_1205.
        Dim rejected = TryCast(ex, SilaWebRejection)
        If rejected IsNot Nothing Then Return rejected.Code
        Dim sqlError = TryCast(ex, SqlException)
        If sqlError IsNot Nothing Then Return "SQL_" & sqlError.Number.ToString(CultureInfo.InvariantCulture)
        Return If(ex.Message.StartsWith("WEB_", StringComparison.Ordinal) OrElse
                  ex.Message.StartsWith("STORE_", StringComparison.Ordinal),
                  ex.Message, "ERROR")
    End Function

    ''' <summary>نص المستخدم في عطل المعاملة.</summary>
    Friend Shared Function ErrorMessage(ex As Exception) As String
        ' Known codes get fixed texts, and SQL Server unique-key violations 2627 and 2601 read as
        ' a numbering clash. Any other error shows its raw message.
        Select Case ErrorCode(ex)
            Case "WEB_DOCUMENT_NUMBER_BUSY"
                Return "ترقيم الدفتر مشغول بمستخدم آخر الآن؛ أعد المحاولة بعد لحظات."
            Case "WEB_NUMBER_TABLE_INVALID" : Return "جدول ترقيم الدفتر غير صالح."
            Case "WEB_ACCOUNT_UNAVAILABLE" : Return "أحد الحسابين غير متاح لهذا الدفتر."
            Case "WEB_AMOUNT_REQUIRED" : Return "القيمة يجب أن تكون أكبر من صفر."
            Case "WEB_CURRENCY_SETUP"
                Return "حسابا ربح وخسارة العملة غير مضبوطين في إعدادات دليل الحسابات."
            Case "STORE_FISCAL_DATABASE_LOCKED"
                Return "قاعدة السنة المالية مقفلة؛ لا يمكن إضافة مستندات."
            Case "SQL_1205"
                Return "قاعدة البيانات مشغولة الآن؛ لم يُحفظ السطر. أعد المحاولة."
            Case "SQL_2627", "SQL_2601"
                Return "تعارض في الترقيم؛ لم يُحفظ السطر. أعد المحاولة."
            Case Else : Return "تعذر حفظ السطر: " & ex.Message
        End Select
    End Function

#End Region

#Region "كشف حركة الحساب"

    ''' <summary>
    ''' حركة الحساب في الفترة، مع القيمة بإشارة الجانب الطبيعي للحساب ونص حالة المستند. لا يكتب شيئًا.
    ''' </summary>
    Friend Shared Function LoadMovements(cs As String, treeId As Long, sheetId As Long,
                                         fromDate As Date, toDate As Date,
                                         Optional branchCondition As String = "") As DataTable
        Dim account As SilaAccountTxnAccount
        Dim hasProject As Boolean, hasProjectItem As Boolean, hasBranch As Boolean, currentSql As String
        Dim t As DataTable
        Using c As New SqlConnection(cs)
            c.Open()
            ' اسم الحساب وتصنيفه وجانبه الطبيعي.
            account = ReadAccountForMovements(c, cs, treeId)
            ' Optional TblQaid columns are probed so the query still runs on schemas without them,
            ' selecting 0 in their place.
            hasProject = ColumnExists(c, Nothing, "TblQaid", "ProjectID")
            hasProjectItem = ColumnExists(c, Nothing, "TblQaid", "ProjectItemID")
            hasBranch = ColumnExists(c, Nothing, "TblQaid", "BranchID")
            ' Net uses the currency columns unless both are zero, and then falls back to ma minus
            ' da. Example: Currma 0, Currda 0, ma 150, da 0 gives 150, while Currma 0 and Currda
            ' 40 gives -40. A missing or zero CurrID is shown as the base currency.
            currentSql =
                "SELECT q.IDNumber, ISNULL(q.QaidID,0) AS QaidID, ISNULL(q.DocumentType,0) AS SheetID, " &
                "ISNULL(q.DocumentID,0) AS DocumentID, ISNULL(n.DocumentNo,N'') AS DocumentNo, " &
                "n.DocumentDate AS TxnDate, ISNULL(q.Note,N'') AS Note, " &
                "CONVERT(decimal(28,3),CASE WHEN ISNULL(q.Currma,0)=0 AND ISNULL(q.Currda,0)=0 " &
                "THEN ISNULL(q.ma,0)-ISNULL(q.da,0) ELSE ISNULL(q.Currma,0)-ISNULL(q.Currda,0) END) AS Net, " &
                "ISNULL(NULLIF(q.CurrID,0),@base) AS CurrID, ISNULL(cu.CurrName,N'') AS CurrName, " &
                "ISNULL(q.TreeCostID,0) AS TreeCostID, ISNULL(tc.TreeCostName,N'') AS TreeCostName, " &
                $"{If(hasProject, "ISNULL(q.ProjectID,0)", "CONVERT(bigint,0)")} AS ProjectID, " &
                $"{If(hasProjectItem, "ISNULL(q.ProjectItemID,0)", "CONVERT(bigint,0)")} AS ProjectItemID, " &
                "ISNULL(s.SheetName,N'') AS SheetName, " &
                "CONVERT(int,ISNULL(s.DocumentType,0)) AS DocKind, ISNULL(q.DocumentWait,0) AS Wait, " &
                "ISNULL((SELECT STUFF((SELECT N' + ' + ISNULL(t2.TreeName,N'') " &
                "FROM dbo.TblQaid q2 JOIN dbo.TblTree t2 ON t2.TreeID=q2.TreeID " &
                "WHERE q2.QaidID=q.QaidID AND q2.IDNumber<>q.IDNumber AND ISNULL(q2.Del,0)<>1 " &
                "ORDER BY q2.IDNumber FOR XML PATH(N''),TYPE).value('.','nvarchar(max)'),1,3,N'')),N'') AS Counter " &
                "FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID " &
                "LEFT JOIN dbo.TblSheet s ON s.SheetID=q.DocumentType " &
                "LEFT JOIN dbo.TblCurrency cu ON cu.CurrID=ISNULL(NULLIF(q.CurrID,0),@base) " &
                "LEFT JOIN dbo.TblTreeCost tc ON tc.TreeCostID=q.TreeCostID " &
                "WHERE q.TreeID=@t AND ISNULL(q.Del,0)<>1 AND ISNULL(n.Del,0)<>1 " &
                "AND n.DocumentDate>=@from AND n.DocumentDate<DATEADD(day,1,@to) " &
                $"{If(sheetId > 0, "AND q.DocumentType=@sheet ", "")}{If(hasBranch AndAlso Not String.IsNullOrWhiteSpace(branchCondition), branchCondition & " ", "")}" &
                "ORDER BY n.DocumentDate, q.QaidID, q.IDNumber"
            ' The date filter uses < DATEADD(day,1,@to), so every line on the last day is
            ' included. Counter joins the names of the entry's other live lines with " + ", and
            ' STUFF removes the leading separator. branchCondition is appended as given, only when
            ' TblQaid has BranchID, and @sheet is bound even when no sheet filter is used.
            t = Table(c, Nothing, currentSql,
                "@t", treeId, "@base", BaseCurrencyId(c, Nothing),
                "@from", fromDate.Date, "@to", toDate.Date, "@sheet", sheetId)
            ' These three columns are computed in .NET after the query returns.
            t.Columns.Add("Amount", GetType(Decimal))
            t.Columns.Add("StatusText", GetType(String))
            t.Columns.Add("NaturalKnown", GetType(Boolean))
            For Each r As DataRow In t.Rows
                ' إشارة القيمة بجانب الحساب الطبيعي، وإلا كأنه مدين.
                Dim natural = If(account.NaturalSide = 0, 1, account.NaturalSide)
                ' Example: a payable with natural side -1 and Net -80 shows Amount 80. An account
                ' with an unknown side keeps Net's sign, and NaturalKnown is False.
                r("Amount") = natural * Dec(r("Net"))
                r("NaturalKnown") = account.NaturalSide <> 0
                ' StatusText joins the book name (or the generic caption when empty), the document
                ' number when present, and an unposted marker when Wait is 1.
                Dim k = Txt(r("SheetName"))
                Dim n = Txt(r("DocumentNo"))
                r("StatusText") = ((If(k = "", "مستند", k)) &
                                   (If(n = "", "", " رقم " & n)) &
                                   (If(Num(r("Wait")) = 1, " (غير مرحّل)", ""))).Trim()
            Next
            Return t
        End Using
    End Function

    ''' <summary>
    ''' بطاقة الحساب لكشف الحركة: اسمه وتصنيفه وجانبه الطبيعي.
    ''' </summary>
    Private Shared Function ReadAccountForMovements(c As SqlConnection, cs As String,
                                                    treeId As Long) As SilaAccountTxnAccount
        ' Unlike ReadAccount, this does not refuse deleted, non-leaf or hidden accounts. An
        ' unknown TreeID returns with only TreeID set.
        Dim account As New SilaAccountTxnAccount With {.TreeID = treeId}
        Dim t = Table(c, Nothing, "SELECT ISNULL(TreeName,N'') AS TreeName FROM dbo.TblTree WHERE TreeID=@t", "@t", treeId)
        If t.Rows.Count = 0 Then Return account
        account.Name = Txt(t.Rows(0)("TreeName"))
        account.AccountClass = SilaAccountClassService.ResolveClassFor(cs, treeId)
        account.NaturalSide = NaturalSideOf(account.AccountClass, account.Name)
        return account
    End Function

#End Region

#Region "تصنيفات ثابتة"

    ''' <summary>التصنيفات المعرّفة بترتيبها؛ جدول فارغ إن لم يكن جدولها موجودًا.</summary>
    Friend Shared Function LoadCategories(cs As String) As DataTable
        Using c As New SqlConnection(cs)
            c.Open()
            ' A missing table yields a DataTable with no columns and no rows.
            If Not TableExists(c, Nothing, "TblAccountTxnCategory") Then Return New DataTable()
            ' Only rows with Del=0 are listed, ordered by SortOrder and then name. Through the
            ' LEFT JOIN, a category whose account row is gone still appears, with an empty
            ' TreeName.
            Return Table(c, Nothing,
                "SELECT k.CategoryID, k.CategoryName, k.TreeID, ISNULL(t.TreeName,N'') AS TreeName, " &
                "k.SortOrder FROM dbo.TblAccountTxnCategory k " &
                "LEFT JOIN dbo.TblTree t ON t.TreeID=k.TreeID " &
                "WHERE k.Del=0 ORDER BY k.SortOrder, k.CategoryName")
        End Using
    End Function

    ''' <summary>
    ''' Inserts a category when categoryId is 0 or less, and otherwise updates that live category;
    ''' it returns the category ID.
    ''' </summary>
    Friend Shared Function SaveCategory(cs As String, categoryId As Long, name As String,
                                        treeId As Long, sortOrder As Integer,
                                        userNo As Long,
                                        rights As SilaAccountTxnRights) As Long
        ' Rights are checked first. Failures here are thrown as exceptions, unlike the row
        ' confirmation members, which return codes.
        If rights Is Nothing OrElse Not rights.CanManageCategories _
            Then Throw New UnauthorizedAccessException("ليس لديك صلاحية تعريف التصنيفات؛ تُعرَّف بصلاحية دليل الحسابات.")
        ' The name is normalised by Txt before the empty, length and duplicate checks, so names
        ' that differ only in spacing count as duplicates.
        name = Txt(name)
        If name = "" Then Throw New InvalidOperationException("اكتب اسم التصنيف.")
        If name.Length > 100 Then Throw New InvalidOperationException("اسم التصنيف أطول من 100 حرف.")
        Using c As New SqlConnection(cs)
            c.Open()
            If Not TableExists(c, Nothing, "TblAccountTxnCategory") _
                Then Throw New InvalidOperationException("تحتاج قاعدة البيانات إلى تحديث لمعاملات الحساب.")
            ' حساب التصنيف يجب أن يكون حسابًا تحليليًا قائمًا.
            Dim account = ReadAccount(c, Nothing, cs, treeId, userNo)
            If account.Problem <> "" Then Throw New InvalidOperationException(account.Problem)
            Dim now = DateTime.Now
            Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                Try
                    ' Under serializable isolation the duplicate check locks the matching key
                    ' range, so two concurrent saves of the same name cannot both pass. The
                    ' category's own ID is excluded, so saving it under its current name succeeds.
                    If Scalar(c, tx, "SELECT TOP(1) CategoryID FROM dbo.TblAccountTxnCategory WITH (UPDLOCK,HOLDLOCK) " &
                                     "WHERE Del=0 AND CategoryName=@n AND CategoryID<>@id",
                              "@n", name, "@id", categoryId) IsNot Nothing _
                        Then Throw New InvalidOperationException("يوجد تصنيف بهذا الاسم.")
                    If categoryId > 0 Then
                        Run(c, tx, "UPDATE dbo.TblAccountTxnCategory SET CategoryName=@n,TreeID=@t,SortOrder=@o," &
                                   "EditUser=@u,EditDate=@d,EditTime=@tm WHERE CategoryID=@id AND Del=0",
                            "@n", name, "@t", treeId, "@o", sortOrder, "@u", userNo,
                            "@d", now.Date, "@tm", now.TimeOfDay, "@id", categoryId)
                    Else
                        ' OUTPUT inserted.CategoryID returns the new row's ID from the same
                        ' statement.
                        categoryId = Num(Scalar(c, tx,
                            "INSERT INTO dbo.TblAccountTxnCategory(CategoryName,TreeID,SortOrder,SaveUser,SaveDate," &
                            "SaveTime,Del) OUTPUT inserted.CategoryID VALUES(@n,@t,@o,@u,@d,@tm,0)",
                            "@n", name, "@t", treeId, "@o", sortOrder, "@u", userNo,
                            "@d", now.Date, "@tm", now.TimeOfDay))
                    End If
                    tx.Commit()
                    Return categoryId
                Catch
                    ' An error from Rollback is ignored so that the original exception is
                    ' rethrown.
                    Try
                        If tx.Connection IsNot Nothing Then tx.Rollback()
                    Catch
                    End Try
                    Throw
                End Try
            End Using
        End Using
    End Function

    Friend Shared Sub DeleteCategory(cs As String, categoryId As Long,
                                     userNo As Long,
                                     rights As SilaAccountTxnRights)
        ' Uses the same rights rule as SaveCategory.
        If rights Is Nothing OrElse Not rights.CanManageCategories _
            Then Throw New UnauthorizedAccessException("ليس لديك صلاحية تعريف التصنيفات؛ تُعرَّف بصلاحية دليل الحسابات.")
        Using c As New SqlConnection(cs)
            c.Open()
            ' This is a soft delete: Del becomes 1 and TreeID is cleared, while an unknown or
            ' already deleted ID changes nothing. The single statement runs without an explicit
            ' transaction.
            Dim now = DateTime.Now
            ' حذف منطقي؛ لا تُمس المستندات المحفوظة.
            Run(c, Nothing,
                "UPDATE dbo.TblAccountTxnCategory SET Del=1,TreeID=0,DeleteUser=@u,DeleteDate=@d,DeleteTime=@tm " &
                "WHERE CategoryID=@id AND Del=0",
                "@u", userNo, "@d", now.Date, "@tm", now.TimeOfDay, "@id", categoryId)
        End Using
    End Sub

#End Region

End Class
