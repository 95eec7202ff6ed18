' حزم بيانات سيلا ستوديو: لكل حزمة صفها (grain)، ولكل عمود طبيعته (Kind).
' النطاق (فرع / مركز تكلفة / مخزن) يُطبَّق داخل كل حزمة، والأرصدة من تقارير
' سيلا الرسمية، و«بلا فترة» تعني الحالة الحالية لا كل المدة.
Friend NotInheritable Class SilaReportStudioPacks

    ''' <summary>
    ''' Message for the UnauthorizedAccessException that LockedValue throws. It is thrown when the
    ''' session has no user row but a non-zero actor, or when the user row lacks a scope column. It
    ''' is Friend, so callers outside the class can show or compare the same text.
    ''' </summary>
    Friend Const DeniedScopeText As String = "النطاق لا يسمح بقراءة هذه البيانات."

    ''' <summary>
    ''' SQL CASE that turns the sheet's DocumentType into an Arabic label: 1 sale, 2 purchase, 3
    ''' sale return, 4 purchase return, anything else "other". It assumes TblSheet is aliased s, as
    ''' in both invoice tails.
    ''' </summary>
    Private Const InvoiceKind As String = "CASE s.DocumentType WHEN 1 THEN N'بيع' " & "WHEN 2 THEN N'شراء' WHEN 3 THEN N'مرتجع بيع' WHEN 4 THEN N'مرتجع شراء' " & "ELSE N'أخرى' END"
    ''' <summary>
    ''' Sign factor for invoice measures: document types 3 and 4 (the two returns) give -1,
    ''' everything else 1. For example, a return whose net is 150 contributes -150 to a signed sum.
    ''' </summary>
    Private Const InvoiceSign As String =
        "CASE WHEN s.DocumentType IN (3,4) THEN -1 ELSE 1 END"
    ''' <summary>
    ''' Header exchange rate expression. A CurrSarf of 0 or NULL becomes 1 through NULLIF then
    ''' ISNULL, so a missing rate leaves the document amount unchanged instead of zeroing it. For
    ''' example, a line sum of 100 with a rate of 3.75 gives 375, and with a rate of 0 gives 100.
    ''' </summary>
    Private Const HeaderRate As String = "ISNULL(NULLIF(a.CurrSarf,0),1)"
    ''' <summary>
    ''' Define runs once, on the first All() call. Lazy(Of T) with the default mode is thread-safe
    ''' for that first build. After that every caller shares the same list, and per-session
    ''' differences come only from Allowed and Columns(ctx).
    ''' </summary>
    Private Shared ReadOnly _all As New Lazy(Of List(Of SilaReportStudioPack))(AddressOf Define)

    ''' <summary>
    ''' Table/column pairs attached through Probed to the branch_name column of both invoice packs.
    ''' Because Probed takes a ParamArray, passing this array directly stores this same instance on
    ''' both columns. The receipts pack builds its own pairs naming TblEsal instead.
    ''' </summary>
    Private Shared ReadOnly BranchProbe As String()() = {
                                            New String() {"dbo.TblFatora", "BranchID"},
                                            New String() {"dbo.TblBranch", "BranchName"}
                                        }

    ''' <summary>
    ''' The class exposes only shared members, so the private constructor prevents instances.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns the shared lazily built list itself, not a copy, so any change a caller makes to it
    ''' is seen by every later caller.
    ''' </summary>
    Friend Shared Function All() As List(Of SilaReportStudioPack)
        Return _all.Value
    End Function

    ''' <summary>
    ''' Exact, case-sensitive ordinal match on the pack name, returning the first hit. It returns
    ''' Nothing for an unknown name or a Nothing name. The nine names in Define are distinct.
    ''' </summary>
    Friend Shared Function Find(ByVal name As String) As SilaReportStudioPack
        Return All().FirstOrDefault(Function(pack) String.Equals(pack.Name, name, StringComparison.Ordinal))
    End Function

    ''' <summary>الحزم بصيغة الحارس: الأعمدة المسموح بها لجلسة المستخدم فقط؛ مجال المستخدم تقليص لا توسيع.</summary>
    Friend Shared Function GuardCatalogue(ByVal ctx As VelratoReportStudioContext) As List(Of SilaReportStudioSqlGuard.Pack)
        ' Builds the catalogue the SQL guard checks against for one session. Packs the context
        ' does not allow are left out entirely. Only the columns that Columns(ctx) returns are
        ' copied, so the guard never sees a column hidden from this user.
        Dim packs As New List(Of SilaReportStudioSqlGuard.Pack)
        For Each pack In All()
            If Not pack.Allowed(ctx) Then Continue For
            ' IsDimension and KeyColumn are carried over so the guard knows which packs are card
            ' lists and which column joins to them.
            Dim guardPack As New SilaReportStudioSqlGuard.Pack() With {.Name = pack.Name, .IsDimension = pack.IsDimension, .KeyColumn = pack.KeyColumn}
            ' Only Name, Kind and Role are copied. The column's SQL text, caption and note stay in
            ' the pack definitions and are not part of the guard's view.
            For Each col In pack.Columns(ctx)
                ' Kind marks amounts, quantities, prices and counts. Role marks date, currency and
                ' unit columns, matching what DateColumn, Currency and the unit_name column set.
                guardPack.Columns.Add(New SilaReportStudioSqlGuard.PackColumn() With {.Name = col.Name, .Kind = col.Kind, .Role = col.Role})
            Next
            packs.Add(guardPack)
        Next
        Return packs
    End Function

    ''' <summary>
    ''' Cache for Dictionary(). It is built once for all sessions from AllColumns, not from a user's
    ''' permitted columns, which is why UserNotes separately reports what a session cannot use.
    ''' </summary>
    Private Shared _dictionary As String

    ''' <summary>
    ''' Produces the markdown-style data dictionary for the run_query tool. Each pack gets a "###"
    ''' heading with its name and title. Under it come the grain line, a period line chosen by
    ''' UsesPeriod, the pack notes as "- " bullets, and one indented line per column.
    ''' </summary>
    Friend Shared Function Dictionary() As String
        If _dictionary IsNot Nothing Then Return _dictionary
        Dim builder As New System.Text.StringBuilder()
        builder.AppendLine("## قاموس حزم البيانات (لأداة run_query)")

        For Each pack In All()
            builder.Append("### ").Append(pack.Name).Append(" — ").Append(pack.Title)
            ' Dimension packs also name their key column in the heading, so the reader knows what
            ' to join them on.
            If pack.IsDimension Then builder.Append(" (بطاقات، مفتاحها ").Append(pack.KeyColumn).Append(")")
            builder.AppendLine()
            builder.Append("الصف: ").AppendLine(pack.Grain)
            ' UsesPeriod chooses between "bound to the run period" and "no period: current state".
            ' stock_now, items and accounts leave it unset, so they get the second text.
            builder.AppendLine(If(pack.UsesPeriod, "مقيّدة بفترة التشغيل (period).", "بلا فترة: الحالة الحالية."))
            For Each note In pack.Notes
                builder.Append("- ").AppendLine(note)
            Next

            ' Iterates AllColumns rather than a session's column list, so restricted columns still
            ' appear here. UserNotes is what tells the session not to use them.
            For Each column In pack.AllColumns
                ' Each column line is two spaces, the column name, the TypeLabel in parentheses, a
                ' colon and the caption. For example, stock_now's quantity shows the base-quantity
                ' label rather than the generic number label.
                builder.Append("  ").Append(column.Name).Append(" (").Append(TypeLabel(column)).Append("): ").Append(column.Caption)
                ' In Visual Basic, Nothing compares equal to "", so both empty and unset notes are
                ' skipped.
                If column.Note <> "" Then builder.Append(" — ").Append(column.Note)
                builder.AppendLine()
            Next
            builder.AppendLine()
        Next

        ' Trim drops the blank line appended after the last pack before the text is cached.
        _dictionary = builder.ToString().Trim()
        Return _dictionary
    End Function

    ''' <summary>
    ''' Kind is checked first, so a measure shows its specific label (base amount, document amount,
    ''' base quantity, unit quantity, price or count). Only when Kind matches none of those six
    ''' cases does the plain Type decide.
    ''' </summary>
    Private Shared Function TypeLabel(ByVal column As SilaReportStudioPackColumn) As String
        Select Case column.Kind
            Case SilaReportStudioSqlGuard.MeasureKind.BaseAmount : Return "مبلغ بالعملة الأساسية"
            Case SilaReportStudioSqlGuard.MeasureKind.DocumentAmount : Return "مبلغ بعملة المستند"
            Case SilaReportStudioSqlGuard.MeasureKind.BaseQuantity : Return "كمية بالوحدة الأساسية"
            Case SilaReportStudioSqlGuard.MeasureKind.UnitQuantity : Return "كمية بوحدة الإدخال"
            Case SilaReportStudioSqlGuard.MeasureKind.Price : Return "سعر"
            Case SilaReportStudioSqlGuard.MeasureKind.Count : Return "عدد"
        End Select
        ' Number and DateColumn set Type to "number" or "date". Text, Currency and the unit_name
        ' column set no Type, so they fall through to the text label.
        Select Case column.Type
            Case "number" : Return "رقم"
            Case "date" : Return "تاريخ"
        End Select
        Return "نص"
    End Function

    ''' <summary>ملاحظات كل جلسة بقدرها: الحزم المحجوبة والأعمدة المحذوفة، حتى لا يذكرها الذكاء كما لو كانت متاحة له ويحول عليه المستخدم حين لا يجده.</summary>
    Friend Shared Function UserNotes(ByVal ctx As VelratoReportStudioContext) As String
        ' Builds per-session warnings with up to two sentences. The first names the packs this
        ' context is denied. The second lists hidden columns of the allowed packs as pack.column.
        Dim builder As New System.Text.StringBuilder()

        ' Allowed is evaluated once per pack here. The next loop evaluates it again to pick the
        ' allowed packs.
        Dim deniedPacks = All().Where(Function(pack) Not pack.Allowed(ctx)).Select(Function(pack) pack.Name).ToList()
        If deniedPacks.Count > 0 Then
            builder.Append("حزم غير متاحة لهذا المستخدم (لا تستعملها): ").Append(String.Join("، ", deniedPacks)).AppendLine(".")
        End If
        Dim hiddenCaptions As New List(Of String)
        For Each pack In All().Where(Function(candidate) candidate.Allowed(ctx))
            ' The permitted set uses ordinal comparison, matching the exact names in AllColumns.
            ' Any column in AllColumns whose name is not in Columns(ctx) counts as hidden.
            Dim permitted = New HashSet(Of String)(pack.Columns(ctx).Select(Function(column) column.Name), StringComparer.Ordinal)
            ' For example, if Columns(ctx) for sales_invoices leaves out salesman_name, the note
            ' lists "sales_invoices.salesman_name".
            hiddenCaptions.AddRange(pack.AllColumns.Where(Function(column) Not permitted.Contains(column.Name)).Select(Function(column) pack.Name & "." & column.Name))
        Next
        If hiddenCaptions.Count > 0 Then
            builder.Append("أعمدة غير متاحة لهذا المستخدم (لا تستعملها): ").Append(String.Join("، ", hiddenCaptions)).AppendLine(".")
        End If
        ' Returns an empty string when no pack is denied and no column is hidden, since Trim
        ' removes the lone line break too.
        Return builder.ToString().Trim()
    End Function

    ''' <summary>
    ''' Text columns set no Type and no Kind, so TypeLabel gives them the text label.
    ''' </summary>
    Private Shared Function Text(ByVal name As String, ByVal caption As String, ByVal sql As String, Optional ByVal note As String = "") As SilaReportStudioPackColumn
        Return New SilaReportStudioPackColumn() With {.Name = name, .Caption = caption, .Sql = sql, .Note = note}
    End Function

    ''' <summary>
    ''' Number sets Type "number" but no Kind, so TypeLabel shows the plain number label rather than
    ''' a measure label.
    ''' </summary>
    Private Shared Function Number(ByVal name As String, ByVal caption As String, ByVal sql As String, Optional ByVal note As String = "") As SilaReportStudioPackColumn
        Return New SilaReportStudioPackColumn() With {.Name = name, .Caption = caption, .Sql = sql, .Type = "number", .Note = note}
    End Function

    ''' <summary>
    ''' DateColumn takes no note and marks the column with the DateValue role as well as Type
    ''' "date".
    ''' </summary>
    Private Shared Function DateColumn(ByVal name As String, ByVal caption As String, ByVal sql As String) As SilaReportStudioPackColumn
        Return New SilaReportStudioPackColumn() With {.Name = name, .Caption = caption, .Sql = sql, .Type = "date", .Role = SilaReportStudioSqlGuard.ColumnRole.DateValue}
    End Function

    ''' <summary>
    ''' Measure sets Type "number" plus a Kind. The amount flag defaults to True; the quantity
    ''' measures and line_count pass False.
    ''' </summary>
    Private Shared Function Measure(ByVal name As String, ByVal caption As String, ByVal sql As String,
                             ByVal kind As SilaReportStudioSqlGuard.MeasureKind,
                             Optional ByVal amount As Boolean = True, Optional ByVal note As String = "") As SilaReportStudioPackColumn
        Return New SilaReportStudioPackColumn() With {.Name = name, .Caption = caption, .Sql = sql, .Type = "number", .Kind = kind, .Amount = amount, .Note = note}
    End Function

    ''' <summary>
    ''' Stores the probes on the column it was given and returns that same column, so it can wrap a
    ''' Text or Number call inline inside an AddRange list.
    ''' </summary>
    Private Shared Function Probed(ByVal column As SilaReportStudioPackColumn, ByVal ParamArray probes As String()()) As SilaReportStudioPackColumn
        column.Probes = probes
        Return column
    End Function
    ''' <summary>
    ''' Every pack's currency column is named currency_name and carries the Currency role. Only the
    ''' SQL that reads the currency name differs from pack to pack.
    ''' </summary>
    Private Shared Function Currency(ByVal sql As String) As SilaReportStudioPackColumn
        Return New SilaReportStudioPackColumn() With {.Name = "currency_name", .Caption = "عملة المستند", .Sql = sql, .Role = SilaReportStudioSqlGuard.ColumnRole.Currency}
    End Function

    ''' <summary>
    ''' Builds the nine packs in a fixed order, which is the order Dictionary and All present them
    ''' in. Each pack's BuildTail receives the context, the optional period, a parameter-name prefix
    ''' and a parameter list. It returns SQL starting at FROM and adds any SqlParameter it
    ''' references to that list.
    ''' </summary>
    Private Shared Function Define() As List(Of SilaReportStudioPack)
        Dim packs As New List(Of SilaReportStudioPack)

        ' --------------------------------------------------------------------
        ' فواتير البيع والشراء: رؤوسها وسطورها
        ' --------------------------------------------------------------------
        packs.Add(InvoiceHeaders("sales_invoices", "فواتير البيع ومرتجعاتها", "1,3", "العميل"))
        ' The kinds text is spliced into the SQL IN list. InvoiceHeaders also compares it with
        ' "1,3" to choose sales wording, so any other value gets purchase wording.
        packs.Add(InvoiceHeaders("purchase_invoices", "فواتير الشراء ومرتجعاتها", "2,4", "المورد"))
        packs.Add(InvoiceLines("sales_lines", "سطور فواتير البيع ومرتجعاتها", "1,3", "العميل"))
        packs.Add(InvoiceLines("purchase_lines", "سطور فواتير الشراء ومرتجعاتها", "2,4", "المورد"))

        ' --------------------------------------------------------------------
        ' السندات
        ' --------------------------------------------------------------------
        Dim receipts As New SilaReportStudioPack() With {
            .Name = "receipts",
            .Title = "سندات القبض والدفع",
            .Grain = "سند واحد (قبض أو دفع)",
            .ReportFlags = {"BarEsalHaraka"},
            .UsesPeriod = True
        }
        ' Receipt and payment are document types 8 and 9; the kind column maps 8 to receipt and 9
        ' to payment.
        receipts.Notes.Add("السندات المعتمدة من نوعي القبض والدفع فقط؛ سندات التسوية وصرف العملة والحجز خارج هذه الحزمة.")
        receipts.Notes.Add("فرّق دائمًا بين القبض والدفع بالعمود kind؛ لا تجمعهما في رقم واحد.")
        ' For a receipt (type 8), the party is TreeID_da and the cash or bank account is
        ' TreeID_ma. For a payment the two are swapped. This matches the journal pack's captions,
        ' where ma is debit and da is credit.
        receipts.AllColumns.AddRange({
            DateColumn("doc_date", "تاريخ السند", "CONVERT(date,a.DocumentDate)"),
            Text("sheet_name", "الدفتر", "s.SheetName", ""),
            Text("kind", "النوع", "CASE s.DocumentType WHEN 8 THEN N'قبض' WHEN 9 THEN N'دفع' ELSE N'أخرى' END", "القيم: قبض، دفع"),
            Number("receipt_id", "رقم السند الداخلي", "a.EsalID", ""),
            Text("document_no", "رقم المستند", "ISNULL(a.DocumentNo,N'')", ""),
            Number("party_id", "معرف حساب الطرف", "CASE WHEN s.DocumentType=8 THEN a.TreeID_da ELSE a.TreeID_ma END", ""),
            Text("party_number", "رقم حساب الطرف", "(SELECT t.TreeNum FROM dbo.TblTree t WHERE t.TreeID=CASE WHEN s.DocumentType=8 THEN a.TreeID_da ELSE a.TreeID_ma END)", ""),
            Text("party_name", "اسم الطرف (العميل أو المورد أو الحساب المقابل)", "(SELECT t.TreeName FROM dbo.TblTree t WHERE t.TreeID=CASE WHEN s.DocumentType=8 THEN a.TreeID_da ELSE a.TreeID_ma END)", ""),
            Text("cash_account_name", "الخزينة أو البنك", "(SELECT t.TreeName FROM dbo.TblTree t WHERE t.TreeID=CASE WHEN s.DocumentType=8 THEN a.TreeID_ma ELSE a.TreeID_da END)", ""),
            Text("note", "البيان", "ISNULL(a.EsalNote,N'')", ""),
            Probed(Text("branch_name", "الفرع", "(SELECT br.BranchName FROM dbo.TblBranch br WHERE br.BranchID=a.BranchID)", ""),
                   New String() {"dbo.TblEsal", "BranchID"}, New String() {"dbo.TblBranch", "BranchName"}),
            Currency("(SELECT c.CurrName FROM dbo.TblCurrency c WHERE c.CurrID=a.CurrID)"),
            Measure("amount_base", "قيمة السند بالعملة الأساسية", "ISNULL(a.EsalAlQema,0)", SilaReportStudioSqlGuard.MeasureKind.BaseAmount, True, ""),
            Measure("amount_doc", "قيمة السند بعملة المستند", "ISNULL(a.CurrEsalAlQema,0)", SilaReportStudioSqlGuard.MeasureKind.DocumentAmount, True, "")
        })
        ' TblEsal is joined to TblSheet on a.DocumentType=s.SheetID, so the sheet's own
        ' DocumentType decides whether a voucher is a receipt or a payment. Deleted and pending
        ' vouchers are excluded before the access, branch, cost-center and period filters are
        ' appended.
        receipts.BuildTail = Function(ctx, fromDate, toDate, prefix, parameters)
                                 Dim tail As New System.Text.StringBuilder("FROM dbo.TblEsal a JOIN dbo.TblSheet s ON a.DocumentType=s.SheetID" &
                                     " WHERE ISNULL(a.Del,0)<>1 AND ISNULL(a.DocumentWait,0)<>1 AND s.DocumentType IN (8,9)")
                                 ' Document-report access filter keyed on the voucher type and the
                                 ' user who saved it. It is checked against this type list and the
                                 ' context subject.
                                 tail.Append(SilaInventoryReportQueryPolicy.DocumentReportFilter("a.DocumentType", "a.SaveUser",
                                                                                                 New Integer() {8, 9, 12, 19, 20, 21, 22}, True, ctx.Subject))
                                 tail.Append(SilaReportStudioScope.BranchFilter(ctx, "a.BranchID", 0L))
                                 ' LockedValue returns a cost center only when the user has one
                                 ' and is not allowed to change it. A locked user then sees only
                                 ' vouchers of that center, and ISNULL makes a NULL center count
                                 ' as 0, which never matches.
                                 Dim tlockedCostCenter As Long = LockedValue(ctx, "TreeCostID", "ChangeTreeCost")
                                 If tlockedCostCenter > 0 Then
                                     ' Parameter names come from prefix & "cost", "from" and "to",
                                     ' so the caller's prefix keeps them from colliding with
                                     ' parameters in the rest of the statement.
                                     tail.Append(" AND ISNULL(a.TreeCostID,0)=" & prefix & "cost")
                                     parameters.Add(New SqlClient.SqlParameter(prefix & "cost", SqlDbType.BigInt) With {.Value = tlockedCostCenter})
                                 End If
                                 ' The period is appended last. It binds on the voucher header
                                 ' date and adds no condition when neither bound is given.
                                 tail.Append(Period("a.DocumentDate", fromDate, toDate, prefix, parameters))
                                 Return tail.ToString()
                             End Function
        packs.Add(receipts)

        ' --------------------------------------------------------------------
        ' القيود: حركات لا أرصدة (الأرصدة من تقارير سيلا الرسمية)
        ' --------------------------------------------------------------------
        Dim journalLines As New SilaReportStudioPack() With {
            .Name = "journal_lines",
            .Title = "سطور القيود المحاسبية",
            .Grain = "سطر قيد واحد (حساب، مدين أو دائن)",
            .ReportFlags = {"BarQaidHaraka"},
            .UsesPeriod = True
        }
        ' Opening and closing entries are flagged on the TblQaidNo header, which is why is_opening
        ' and is_closing read a.IsQaidFirst and a.IsQaidLast.
        journalLines.Notes.Add("حركات فقط: لا تحسب منها رصيد حساب ولا رصيد عميل؛ الأرصدة والميزان والقوائم من تقارير سيلا الرسمية.")
        journalLines.Notes.Add("قيد الافتتاح وقيد الإقفال معلّمان بـ is_opening وis_closing؛ استبعدهما عند تحليل حركة الفترة.")
        ' net is ma minus da per line, cast to decimal(19,4). For example, a line with ma 500
        ' gives 500 and a line with da 200 gives -200, so summing net over an account gives its
        ' movement, not its balance.
        journalLines.AllColumns.AddRange({
            DateColumn("doc_date", "تاريخ القيد", "CONVERT(date,a.DocumentDate)"),
            Number("entry_id", "رقم القيد الداخلي", "b.QaidID", ""),
            Text("sheet_name", "الدفتر", "(SELECT sh.SheetName FROM dbo.TblSheet sh WHERE sh.SheetID=b.DocumentType)", ""),
            Number("account_id", "معرف الحساب", "b.TreeID", ""),
            Text("account_number", "رقم الحساب", "(SELECT t.TreeNum FROM dbo.TblTree t WHERE t.TreeID=b.TreeID)", ""),
            Text("account_name", "اسم الحساب", "(SELECT t.TreeName FROM dbo.TblTree t WHERE t.TreeID=b.TreeID)", ""),
            Text("cost_center_name", "مركز التكلفة", "(SELECT tc.TreeCostName FROM dbo.TblTreeCost tc WHERE tc.TreeCostID=b.TreeCostID)", ""),
            Text("note", "البيان", "ISNULL(b.Note,N'')", ""),
            Probed(Number("is_opening", "قيد افتتاحي (1 أو 0)", "CASE WHEN ISNULL(a.IsQaidFirst,0)=1 THEN 1 ELSE 0 END", ""),
                   New String() {"dbo.TblQaidNo", "IsQaidFirst"}),
            Probed(Number("is_closing", "قيد إقفال (1 أو 0)", "CASE WHEN ISNULL(a.IsQaidLast,0)=1 THEN 1 ELSE 0 END", ""),
                   New String() {"dbo.TblQaidNo", "IsQaidLast"}),
            Currency("(SELECT cu.CurrName FROM dbo.TblCurrency cu WHERE cu.CurrID=b.CurrID)"),
            Measure("debit", "مدين بالعملة الأساسية", "CONVERT(decimal(19,4),ISNULL(b.ma,0))", SilaReportStudioSqlGuard.MeasureKind.BaseAmount, True, ""),
            Measure("credit", "دائن بالعملة الأساسية", "CONVERT(decimal(19,4),ISNULL(b.da,0))", SilaReportStudioSqlGuard.MeasureKind.BaseAmount, True, ""),
            Measure("net", "الصافي (مدين ناقص دائن) بالعملة الأساسية", "CONVERT(decimal(19,4),ISNULL(b.ma,0)-ISNULL(b.da,0))", SilaReportStudioSqlGuard.MeasureKind.BaseAmount, True, ""),
            Measure("doc_debit", "مدين بعملة السطر", "CONVERT(decimal(19,4),ISNULL(b.Currma,0))", SilaReportStudioSqlGuard.MeasureKind.DocumentAmount, True, ""),
            Measure("doc_credit", "دائن بعملة السطر", "CONVERT(decimal(19,4),ISNULL(b.Currda,0))", SilaReportStudioSqlGuard.MeasureKind.DocumentAmount, True, "")
        })
        ' TblQaidNo (a) is the entry header and TblQaid (b) its lines. Both must be neither
        ' deleted nor pending, and entry id 0 is excluded. The cost-center lock and branch filter
        ' apply to the line, while the period applies to the header date.
        journalLines.BuildTail = Function(ctx, fromDate, toDate, prefix, parameters)
                                     Dim tail As New System.Text.StringBuilder("FROM dbo.TblQaidNo a JOIN dbo.TblQaid b ON a.QaidID=b.QaidID" &
                                         " WHERE b.QaidID<>0" &
                                         " AND ISNULL(b.DocumentWait,0)<>1 AND ISNULL(b.Del,0)<>1" &
                                         " AND ISNULL(a.DocumentWait,0)<>1 AND ISNULL(a.Del,0)<>1")
                                     Dim tlockedCostCenter As Long = LockedValue(ctx, "TreeCostID", "ChangeTreeCost")
                                     If tlockedCostCenter > 0 Then
                                         tail.Append(" AND ISNULL(b.TreeCostID,0)=" & prefix & "cost")
                                         parameters.Add(New SqlClient.SqlParameter(prefix & "cost", SqlDbType.BigInt) With {.Value = tlockedCostCenter})
                                     End If
                                     tail.Append(SilaReportStudioScope.BranchFilter(ctx, "b.BranchID", 0L))
                                     tail.Append(Period("a.DocumentDate", fromDate, toDate, prefix, parameters))
                                     Return tail.ToString()
                                 End Function
        packs.Add(journalLines)

        ' --------------------------------------------------------------------
        ' مخزون الأصناف: الرصيد الحالي فقط (لا الرصيد التاريخي)
        ' --------------------------------------------------------------------
        Dim stockNow As New SilaReportStudioPack() With {
            .Name = "stock_now",
            .Title = "أرصدة الأصناف الحالية في المخازن",
            .Grain = "صنف في مخزن (الرصيد الحالي، لا التاريخي)",
            .ReportFlags = {"BarItemMelsavel"},
            .GroupBy = "a.ItemID,a.ItemName,a.ItemCode,a.ItemType,b.StoreID"
        }
        stockNow.Notes.Add("الأصناف المخزنية فقط؛ الخدمات والإضافات والمحذوف خارج الحزمة.")
        stockNow.Notes.Add("لا تجمعها مع حزمة حركة في SELECT واحد: الصنف يتكرر بعدد المخازن.")
        ' Non-aggregate columns must stay within GroupBy. quantity sums StoreMelsavel across
        ' item-store rows, and reorder_level uses MAX because it is the same item value in every
        ' row of a group.
        stockNow.AllColumns.AddRange({
            Number("item_id", "معرف الصنف", "a.ItemID", ""),
            Text("item_code", "كود الصنف", "ISNULL(a.ItemCode,N'')", ""),
            Text("item_name", "اسم الصنف", "a.ItemName", ""),
            Text("store_name", "المخزن", "(SELECT st.StoreName FROM dbo.TblStore st WHERE st.StoreID=b.StoreID)", ""),
            Measure("quantity", "الكمية الحالية بالوحدة الأساسية", "SUM(ISNULL(b.StoreMelsavel,0))", SilaReportStudioSqlGuard.MeasureKind.BaseQuantity, False, ""),
            Number("reorder_level", "حد الطلب", "MAX(ISNULL(a.ItemMelsavelLow,0))", "قيمة على الصنف: لا تجمعها عبر المخازن")
        })
        ' Keeps non-deleted items whose ItemType is neither 1 nor 4 (service and extras in the
        ' items pack's labels), with a positive StoreID that exists in TblStore. No Period is
        ' appended, so fromDate and toDate have no effect and quantities are current.
        stockNow.BuildTail = Function(ctx, fromDate, toDate, prefix, parameters)
                                 Dim tail As New System.Text.StringBuilder("FROM dbo.TblItem a JOIN dbo.TblStoreItem b" &
                                     " ON a.ItemID=b.ItemID WHERE ISNULL(a.Del,0)<>1 AND a.ItemType<>1 AND a.ItemType<>4 AND b.StoreID>0 AND EXISTS(SELECT 1 FROM dbo.TblStore validReportStore WHERE validReportStore.StoreID=b.StoreID)")
                                 tail.Append(SilaItemMasterQueryHelper.StandardItemFilter(ctx.Source, "a"))
                                 ' A user locked to one store through StoreID and ChangeStore sees
                                 ' only that store's rows. With no lock, every store passes.
                                 Dim tlockedStore As Long = LockedValue(ctx, "StoreID", "ChangeStore")
                                 If tlockedStore > 0 Then
                                     tail.Append(" AND b.StoreID=" & prefix & "store")
                                     parameters.Add(New SqlClient.SqlParameter(prefix & "store", SqlDbType.BigInt) With {.Value = tlockedStore})
                                 End If
                                 Return tail.ToString()
                             End Function
        packs.Add(stockNow)

        ' --------------------------------------------------------------------
        ' بطاقات البُعد: الأصناف والحسابات
        ' --------------------------------------------------------------------
        Dim items As New SilaReportStudioPack() With {
            .Name = "items",
            .Title = "بطاقات الأصناف",
            .Grain = "صنف واحد",
            .ReportFlags = {"BarItemMelsavel", "BarMojmalDakhl"},
            .IsDimension = True,
            .KeyColumn = "item_id"
        }
        ' item_id is the only join key, matching KeyColumn.
        items.Notes.Add("اربطها بمفتاحها item_id فقط.")
        items.AllColumns.AddRange({
            Number("item_id", "معرف الصنف", "a.ItemID", ""),
            Text("item_code", "كود الصنف", "ISNULL(a.ItemCode,N'')", ""),
            Text("item_name", "اسم الصنف", "a.ItemName", ""),
            Text("item_type", "طبيعة الصنف", "CASE WHEN a.ItemType=1 THEN N'خدمة' WHEN a.ItemType=4 THEN N'إضافات' ELSE N'مخزني' END", "القيم: مخزني، خدمة، إضافات"),
            Probed(Text("category_name", "تصنيف الصنف", "(SELECT ic.CategoryName FROM dbo.TblItemCategory ic WHERE ic.CategoryID=a.ItemCategoryID)", ""),
                   New String() {"dbo.TblItem", "ItemCategoryID"}, New String() {"dbo.TblItemCategory", "CategoryID"}, New String() {"dbo.TblItemCategory", "CategoryName"}),
            Measure("sale_price", "سعر البيع المسجل على بطاقة الصنف", "ISNULL(a.ItemSar,0)", SilaReportStudioSqlGuard.MeasureKind.Price, True, "بعملة الصنف لا عملة الفاتورة؛ للعرض فقط")
        })
        ' Items have no period and no branch or store filter, only the deleted check and the
        ' shared standard item filter for the context's source.
        items.BuildTail = Function(ctx, fromDate, toDate, prefix, parameters)
                              Return "FROM dbo.TblItem a WHERE ISNULL(a.Del,0)<>1" & SilaItemMasterQueryHelper.StandardItemFilter(ctx.Source, "a")
                          End Function
        packs.Add(items)

        Dim accounts As New SilaReportStudioPack() With {
            .Name = "accounts",
            .Title = "شجرة الحسابات",
            .Grain = "حساب واحد",
            .ReportFlags = {"BarQaidHaraka", "BarTreeHaraka"},
            .IsDimension = True,
            .KeyColumn = "account_id"
        }
        ' is_leaf is 1 when the account has no non-deleted child. A parent whose children are all
        ' deleted therefore counts as a leaf.
        accounts.Notes.Add("اربطها بمفتاحها account_id فقط. لا أرصدة فيها.")
        accounts.AllColumns.AddRange({
            Number("account_id", "معرف الحساب", "t.TreeID", ""),
            Text("account_number", "رقم الحساب", "t.TreeNum", ""),
            Text("account_name", "اسم الحساب", "t.TreeName", ""),
            Number("parent_id", "معرف الحساب الأب", "t.TreeParentID", ""),
            Text("parent_name", "اسم الحساب الأب", "(SELECT p.TreeName FROM dbo.TblTree p WHERE p.TreeID=t.TreeParentID)", ""),
            Number("level_no", "مستوى الحساب في الشجرة", "t.TreeLevel", ""),
            Text("tree_type", "نوع الحساب", "t.TreeType", ""),
            Number("is_leaf", "حساب تحليلي بلا أبناء (1 أو 0)", "CASE WHEN EXISTS(SELECT 1 FROM dbo.TblTree c WHERE c.TreeParentID=t.TreeID AND ISNULL(c.Del,0)<>1) THEN 0 ELSE 1 END", "")
        })
        accounts.BuildTail = Function(ctx, fromDate, toDate, prefix, parameters)
                                 ' Hidden accounts are excluded unless the user row has a non-zero
                                 ' ShowHideTree. UserFlag is false when there is no user row, so
                                 ' such a context does not see hidden accounts.
                                 Return "FROM dbo.TblTree t WHERE ISNULL(t.Del,0)<>1" & If(UserFlag(ctx, "ShowHideTree"), "", " AND ISNULL(t.HideTree,0)=0")
                             End Function
        packs.Add(accounts)

        Return packs
    End Function

    ''' <summary>
    ''' Shared builder for the sales and purchase header packs. kinds both restricts the sheet types
    ''' in SQL and selects the wording of the notes and the kind values. partyWord goes into the
    ''' party captions.
    ''' </summary>
    Private Shared Function InvoiceHeaders(ByVal name As String, ByVal title As String, ByVal kinds As String, ByVal partyWord As String) As SilaReportStudioPack
        Dim pack = New SilaReportStudioPack() With {
            .Name = name,
            .Title = title,
            .Grain = "فاتورة واحدة (رأسها)",
            .ReportFlags = {"BarFatoraHaraka"},
            .UsesPeriod = True
        }
        pack.Notes.Add("المعتمد غير المحذوف فقط. المرتجع صف مستقل (is_return = 1).")
        ' Example: a sale with net 1000 and a sale return with net 200 give net_base_signed 1000
        ' and -200, summing to 800. Summing net_base instead would give 1200.
        pack.Notes.Add("net_base_signed يطرح المرتجع: مجموعه هو صافي " & If(kinds = "1,3", "المبيعات", "المشتريات") & " الرسمي. الأعمدة الأخرى غير موقّعة؛ استعملها مع is_return.")
        pack.Notes.Add("لا تربطها بحزمة السطور؛ حزمة السطور تحمل أعمدة الفاتورة أصلًا.")

        ' invoice_key joins type and invoice id as text; type 3 with FatoraID 57 gives "3:57".
        ' line_count counts only lines whose HideRow is 0, the same condition the lines pack
        ' filters on.
        pack.AllColumns.AddRange({
            DateColumn("doc_date", "تاريخ الفاتورة", "CONVERT(date,a.DocumentDate)"),
            Text("sheet_name", "الدفتر", "s.SheetName", ""),
            Text("kind", "النوع", InvoiceKind, "القيم: " & If(kinds = "1,3", "بيع، مرتجع بيع", "شراء، مرتجع شراء")),
            Number("is_return", "مرتجع (1 أو 0)", "CASE WHEN s.DocumentType IN (3,4) THEN 1 ELSE 0 END", ""),
            Text("invoice_key", "هوية الفاتورة (الدفتر:الرقم)", "CONVERT(varchar(20),a.DocumentType)+':'+CONVERT(varchar(20),a.FatoraID)", ""),
            Text("document_no", "رقم المستند", "ISNULL(a.DocumentNo,N'')", ""),
            Number("party_id", "معرف حساب " & partyWord, "a.TreeID", ""),
            Text("party_number", "رقم حساب " & partyWord, "(SELECT t.TreeNum FROM dbo.TblTree t WHERE t.TreeID=a.TreeID)", ""),
            Text("party_name", "اسم " & partyWord, "(SELECT t.TreeName FROM dbo.TblTree t WHERE t.TreeID=a.TreeID)", ""),
            Probed(Text("salesman_name", "المندوب", "(SELECT sm.TreeName FROM dbo.TblTree sm WHERE sm.TreeID=a.TreeID_Mandob)", ""),
                   New String() {"dbo.TblFatora", "TreeID_Mandob"}),
            Probed(Text("branch_name", "الفرع", "(SELECT br.BranchName FROM dbo.TblBranch br WHERE br.BranchID=a.BranchID)", ""), BranchProbe),
            Text("store_name", "المخزن", "(SELECT st.StoreName FROM dbo.TblStore st WHERE st.StoreID=a.StoreID)", ""),
            Text("payment_status", "حالة السداد", "CASE ISNULL(a.FatoraType,0) WHEN 0 THEN N'نقدي/خالص' WHEN 1 THEN N'آجل' WHEN 2 THEN N'حجز' WHEN 3 THEN N'في الطريق' ELSE N'أخرى' END", "القيم: نقدي/خالص، آجل، حجز، في الطريق"),
            New SilaReportStudioPackColumn() With {.Name = "due_date", .Caption = "تاريخ الاستحقاق", .Sql = "CONVERT(date,a.EstehqaqDate)", .Type = "date", .Role = SilaReportStudioSqlGuard.ColumnRole.DateValue},
            Currency("(SELECT c.CurrName FROM dbo.TblCurrency c WHERE c.CurrID=a.CurrID)"),
            Measure("net_base_signed", "الصافي بالعملة الأساسية بعد طرح المرتجع", "CASE WHEN s.DocumentType IN (3,4) THEN -1 ELSE 1 END*ISNULL(a.FatoraAlsafy,0)", SilaReportStudioSqlGuard.MeasureKind.BaseAmount),
            Measure("net_base", "صافي الفاتورة بالعملة الأساسية", "ISNULL(a.FatoraAlsafy,0)", SilaReportStudioSqlGuard.MeasureKind.BaseAmount),
            Measure("gross_base", "إجمالي الفاتورة قبل الخصم بالعملة الأساسية", "ISNULL(a.FatoraTotal,0)", SilaReportStudioSqlGuard.MeasureKind.BaseAmount),
            Measure("discount_base", "خصم الفاتورة بالعملة الأساسية", "ISNULL(a.FatoraAlkhasm,0)", SilaReportStudioSqlGuard.MeasureKind.BaseAmount),
            Measure("paid_base", "المدفوع بالعملة الأساسية", "ISNULL(a.FatoraAlmadfo,0)", SilaReportStudioSqlGuard.MeasureKind.BaseAmount),
            Measure("remaining_base", "الباقي بالعملة الأساسية", "ISNULL(a.FatoraAlbaqy,0)", SilaReportStudioSqlGuard.MeasureKind.BaseAmount),
            Measure("net_doc", "صافي الفاتورة بعملة المستند", "ISNULL(a.CurrFatoraAlsafy,0)", SilaReportStudioSqlGuard.MeasureKind.DocumentAmount),
            Measure("gross_doc", "إجمالي الفاتورة بعملة المستند", "ISNULL(a.CurrFatoraTotal,0)", SilaReportStudioSqlGuard.MeasureKind.DocumentAmount),
            Measure("line_count", "عدد سطور الفاتورة", "(SELECT COUNT(*) FROM dbo.TblFatoraHaraka lc WHERE lc.DocumentType=a.DocumentType AND lc.FatoraID=a.FatoraID AND ISNULL(lc.HideRow,0)=0)", SilaReportStudioSqlGuard.MeasureKind.Count, False, "")
        })
        ' Deleted and pending invoices are excluded, then the movement access filter, branch
        ' filter and period are appended. Both alias arguments of the access filter are "a"
        ' because this pack has no line table.
        pack.BuildTail = Function(ctx, fromDate, toDate, prefix, parameters)
                             Dim tail As New System.Text.StringBuilder("FROM dbo.TblFatora a JOIN dbo.TblSheet s ON a.DocumentType=s.SheetID" &
                                 " WHERE ISNULL(a.Del,0)<>1 AND ISNULL(a.DocumentWait,0)<>1 AND s.DocumentType IN (" & kinds & ")")
                             tail.Append(SilaInventoryReportQueryPolicy.MovementAccessFilterCaptured("a", "a", ctx.Subject, ctx.UserRow))
                             tail.Append(SilaReportStudioScope.BranchFilter(ctx, "a.BranchID", 0L))
                             tail.Append(Period("a.DocumentDate", fromDate, toDate, prefix, parameters))
                             Return tail.ToString()
                         End Function
        Return pack
    End Function

    ''' <summary>
    ''' Line-level twin of InvoiceHeaders. Each row repeats the header columns of its invoice, so
    ''' date, party, branch and payment status need no join back to the header pack.
    ''' </summary>
    Private Shared Function InvoiceLines(ByVal name As String, ByVal title As String, ByVal kinds As String, ByVal partyWord As String) As SilaReportStudioPack
        Dim pack = New SilaReportStudioPack() With {
            .Name = name,
            .Title = title,
            .Grain = "سطر صنف واحد في فاتورة",
            .ReportFlags = {"BarMojmalDakhl"},
            .UsesPeriod = True
        }
        pack.Notes.Add("المعتمد غير المحذوف فقط، وتحمل أعمدة رأس الفاتورة (التاريخ، " & partyWord & "، الفرع).")
        ' Line sums come before the invoice-level discount, so they add up to invoice gross rather
        ' than net.
        pack.Notes.Add("مبالغ السطور (line_gross_*) قبل خصم الفاتورة: مجموعها يساوي إجمالي الفواتير لا صافيها. اذكر ذلك في الشرح.")
        pack.Notes.Add("الأعمدة *_signed تطرح المرتجع. التكلفة والربح غير متاحين هنا.")

        ' Base line values are l.[Sum] times the header rate. For example, a sum of 100 at
        ' CurrSarf 3.75 gives 375, and on a return line line_gross_base_signed becomes -375.
        ' qty_base reads Kmia, while unit_qty reads FatoraKmia in the entry unit.
        pack.AllColumns.AddRange({
            DateColumn("doc_date", "تاريخ الفاتورة", "CONVERT(date,a.DocumentDate)"),
            Text("sheet_name", "الدفتر", "s.SheetName", ""),
            Text("kind", "النوع", InvoiceKind, "القيم: " & If(kinds = "1,3", "بيع، مرتجع بيع", "شراء، مرتجع شراء")),
            Number("is_return", "مرتجع (1 أو 0)", "CASE WHEN s.DocumentType IN (3,4) THEN 1 ELSE 0 END", ""),
            Text("invoice_key", "هوية الفاتورة (الدفتر:الرقم)", "CONVERT(varchar(20),a.DocumentType)+':'+CONVERT(varchar(20),a.FatoraID)", ""),
            Text("document_no", "رقم المستند", "ISNULL(a.DocumentNo,N'')", ""),
            Number("party_id", "معرف حساب " & partyWord, "a.TreeID", ""),
            Text("party_number", "رقم حساب " & partyWord, "(SELECT t.TreeNum FROM dbo.TblTree t WHERE t.TreeID=a.TreeID)", ""),
            Text("party_name", "اسم " & partyWord, "(SELECT t.TreeName FROM dbo.TblTree t WHERE t.TreeID=a.TreeID)", ""),
            Probed(Text("branch_name", "الفرع", "(SELECT br.BranchName FROM dbo.TblBranch br WHERE br.BranchID=a.BranchID)", ""), BranchProbe),
            Probed(Text("salesman_name", "المندوب", "(SELECT sm.TreeName FROM dbo.TblTree sm WHERE sm.TreeID=a.TreeID_Mandob)", ""),
                   New String() {"dbo.TblFatora", "TreeID_Mandob"}),
            Text("payment_status", "حالة سداد الفاتورة", "CASE ISNULL(a.FatoraType,0) WHEN 0 THEN N'نقدي/خالص' WHEN 1 THEN N'آجل' WHEN 2 THEN N'حجز' WHEN 3 THEN N'في الطريق' ELSE N'أخرى' END", "القيم: نقدي/خالص، آجل، حجز، في الطريق"),
            Number("line_id", "رقم السطر الداخلي", "l.IDNumber", ""),
            Number("item_id", "معرف الصنف", "l.ItemID", ""),
            Text("item_code", "كود الصنف", "(SELECT i.ItemCode FROM dbo.TblItem i WHERE i.ItemID=l.ItemID)", ""),
            Text("item_name", "اسم الصنف", "ISNULL((SELECT i.ItemName FROM dbo.TblItem i WHERE i.ItemID=l.ItemID), ISNULL(l.ItemName,N''))", ""),
            New SilaReportStudioPackColumn() With {.Name = "unit_name", .Caption = "وحدة الإدخال", .Sql = "(SELECT u.UnitName FROM dbo.TblUnity u WHERE u.UnitID=l.UnitID)", .Role = SilaReportStudioSqlGuard.ColumnRole.Unit},
            Text("store_name", "مخزن السطر", "(SELECT st.StoreName FROM dbo.TblStore st WHERE st.StoreID=l.StoreID)", ""),
            Currency("(SELECT c.CurrName FROM dbo.TblCurrency c WHERE c.CurrID=l.CurrID)"),
            Measure("qty_base_signed", "الكمية بالوحدة الأساسية بعد طرح المرتجع", "CASE WHEN s.DocumentType IN (3,4) THEN -1 ELSE 1 END*ISNULL(l.Kmia,0)", SilaReportStudioSqlGuard.MeasureKind.BaseQuantity, False, ""),
            Measure("qty_base", "الكمية بالوحدة الأساسية", "ISNULL(l.Kmia,0)", SilaReportStudioSqlGuard.MeasureKind.BaseQuantity, False, ""),
            Measure("unit_qty", "الكمية بوحدة الإدخال", "ISNULL(l.FatoraKmia,0)", SilaReportStudioSqlGuard.MeasureKind.UnitQuantity, False, ""),
            Measure("price_doc", "سعر وحدة الإدخال بعملة المستند", "ISNULL(l.CurrSar,0)", SilaReportStudioSqlGuard.MeasureKind.Price),
            Measure("line_gross_base_signed", "قيمة السطر قبل خصم الفاتورة بالعملة الأساسية بعد طرح المرتجع", "CASE WHEN s.DocumentType IN (3,4) THEN -1 ELSE 1 END*ISNULL(l.[Sum],0)*ISNULL(NULLIF(a.CurrSarf,0),1)", SilaReportStudioSqlGuard.MeasureKind.BaseAmount),
            Measure("line_gross_base", "قيمة السطر قبل خصم الفاتورة بالعملة الأساسية", "ISNULL(l.[Sum],0)*ISNULL(NULLIF(a.CurrSarf,0),1)", SilaReportStudioSqlGuard.MeasureKind.BaseAmount),
            Measure("line_gross_doc", "قيمة السطر قبل خصم الفاتورة بعملة المستند", "ISNULL(l.[Sum],0)", SilaReportStudioSqlGuard.MeasureKind.DocumentAmount)
        })
        ' Lines are joined on both DocumentType and FatoraID, and hidden rows (HideRow not 0) are
        ' dropped, so line counts agree with the header pack's line_count.
        pack.BuildTail = Function(ctx, fromDate, toDate, prefix, parameters)
                             Dim tail As New System.Text.StringBuilder("FROM dbo.TblFatora a" &
                                 " JOIN dbo.TblSheet s ON a.DocumentType=s.SheetID" &
                                 " JOIN dbo.TblFatoraHaraka l ON l.DocumentType=a.DocumentType AND l.FatoraID=a.FatoraID" &
                                 " WHERE ISNULL(a.Del,0)<>1 AND ISNULL(a.DocumentWait,0)<>1 AND ISNULL(l.HideRow,0)=0 " &
                                 "AND s.DocumentType IN (" & kinds & ")")
                             ' Unlike the header pack, the second alias is l, so the access filter
                             ' can test line-level columns as well as the header.
                             tail.Append(SilaInventoryReportQueryPolicy.MovementAccessFilterCaptured("a", "l", ctx.Subject, ctx.UserRow))
                             tail.Append(SilaReportStudioScope.BranchFilter(ctx, "a.BranchID", 0L))
                             tail.Append(Period("a.DocumentDate", fromDate, toDate, prefix, parameters))
                             Return tail.ToString()
                         End Function
        Return pack
    End Function

    ''' <summary>
    ''' Returns the value the user is pinned to, or 0 for no restriction. With no user row, actor 0
    ''' gets 0 and any other actor is refused. A user row missing either column is refused rather
    ''' than run unfiltered.
    ''' </summary>
    Private Shared Function LockedValue(ByVal ctx As VelratoReportStudioContext, ByVal valueColumn As String, ByVal changeColumn As String) As Long
        Dim row = ctx.UserRow
        If row Is Nothing Then
            If ctx.Actor <> 0 Then Throw New UnauthorizedAccessException(DeniedScopeText)
            Return 0
        End If
        If Not row.Table.Columns.Contains(valueColumn) OrElse Not row.Table.Columns.Contains(changeColumn) Then
            Throw New UnauthorizedAccessException(DeniedScopeText)
        End If
        Dim value As Long = CLng(TelvaBexModule.OBJ.ToDec(row(valueColumn), Nothing))
        ' The value counts only when it is positive and the change flag is 0. For example, StoreID
        ' 7 with ChangeStore 0 returns 7, while ChangeStore 1 returns 0, meaning free to choose.
        Return If(value > 0 AndAlso Convert.ToDecimal(TelvaBexModule.OBJ.ToDec(row(changeColumn), Nothing), Globalization.CultureInfo.InvariantCulture) = 0D, value, 0L)
    End Function

    Private Shared Function UserFlag(ByVal ctx As VelratoReportStudioContext, ByVal key As String) As Boolean
        ' True only when the user row exists, has the column, the value is not DBNull, and it
        ' converts to a non-zero decimal. Any of those failing yields False.
        Return ctx.UserRow IsNot Nothing AndAlso ctx.UserRow.Table.Columns.Contains(key) AndAlso Not ctx.UserRow.IsNull(key) AndAlso Convert.ToDecimal(ctx.UserRow(key), Globalization.CultureInfo.InvariantCulture) <> 0D
    End Function

    ''' <summary>
    ''' Appends a half-open date range on the given column. fromDate is inclusive at the start of
    ''' its day. toDate becomes the next day's date with a strict "&lt;", so rows with any time on
    ''' the last day are still included.
    ''' </summary>
    Private Shared Function Period(ByVal column As String, ByVal fromDate As Date?, ByVal toDate As Date?,
                            ByVal prefix As String, ByVal parameters As List(Of SqlClient.SqlParameter)) As String
        Dim tail As New System.Text.StringBuilder()
        ' Each bound is independent: only a from date gives an open-ended range, and neither gives
        ' an empty string with no parameters added.
        If fromDate.HasValue Then
            tail.Append(" AND " & column & ">=" & prefix & "from")
            parameters.Add(New SqlClient.SqlParameter(prefix & "from", SqlDbType.Date) With {.Value = fromDate.Value.Date})
        End If
        If toDate.HasValue Then
            tail.Append(" AND " & column & "<" & prefix & "to")
            parameters.Add(New SqlClient.SqlParameter(prefix & "to", SqlDbType.Date) With {.Value = toDate.Value.Date.AddDays(1)})
        End If
        Return tail.ToString()
    End Function

End Class
