' Builds a printable DevExpress voucher report for a financial transaction that is already saved,
' reading it without writing anything back. LoadAuthorized reads the header, lines and optional
' stored layout inside one serializable transaction and rebuilds them as a SilaFinancialTxnDraft.
' BuildReport then fills the report's parameters and gets its rows from BuildData, which uses
' DataSchema and AddLine. The same draft drives both the row amounts and the totals, so the
' printed lines and the totals stay consistent.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports DevExpress.XtraReports.Expressions
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraReports.UI

''' <summary>بناء وتحميل تقرير سند مالي محفوظ فقط دون إعادة فتح الشاشة أو الكتابة.</summary>
Friend NotInheritable Class VelratoFinancialVoucherPrintService

    Public Const ReportName As String = "RptFinancialVoucher"

    ''' <summary>
    ''' Each call returns a new empty table, so every report gets its own column set; AddLine fills
    ''' exactly these columns by name.
    ''' </summary>
    Public Shared Function DataSchema() As DataTable
        Dim t As New DataTable("FinancialVoucher")
        For Each c In {"FinancialTxnID", "DocumentType", "QaidID", "TreeID", "HeaderTreeID", "BranchID"}
            t.Columns.Add(c, GetType(Long))
        Next
        For Each c In {"DocumentNo", "BookName", "HeaderAccount", "AccountName", "CostName", "Note", "HeaderNote", "CurrencyName",
                        "StateName", "QRCode", "Direction", "AmountText"}
            t.Columns.Add(c, GetType(String))
        Next
        For Each c In {"Debit", "Credit", "Amount", "CurrencyRate"}
            t.Columns.Add(c, GetType(Decimal))
        Next
        t.Columns.Add("DocumentDate", GetType(Date))
        t.Columns.Add("IsHeaderRow", GetType(Boolean))
        Return t
    End Function

    Public Shared Function BuildData(draft As SilaFinancialTxnDraft, bookName As String, currencyName As String,
                                     costs As IDictionary(Of Long, String)) As DataTable
        ' Rows are added in draft.Lines order first, and the single header-account row comes last.
        If draft Is Nothing Then Throw New ArgumentNullException(NameOf(draft))
        Dim t = DataSchema()
        For Each l In draft.Lines
            AddLine(t, draft, bookName, currencyName, l.TreeID, l.TreeName, l.TreeCostID, l.Note, l.Debit, l.Credit, False, costs)
        Next
        ' The header row takes its debit and credit from the ComputeTotals result rather than from
        ' any stored line, so it balances whatever lines the draft holds.
        Dim k = VelratoFinancialTxnService.ComputeTotals(draft)
        ' With no lines, no header row is added and the table stays empty; LoadAuthorized already
        ' refuses drafts without printable lines.
        If draft.Lines.Count > 0 Then AddLine(t, draft, bookName, currencyName, draft.HeaderTreeID,
                                              draft.HeaderTreeName & " (الحساب الرئيسي)", draft.HeaderTreeCostID,
                                              draft.Note, k.HeaderDebit, k.HeaderCredit, True, costs)
        Return t
    End Function

    ''' <summary>
    ''' The header flag reverses the sign of Amount and marks the row through IsHeaderRow; all
    ''' document-level fields are copied from the draft into every row.
    ''' </summary>
    Private Shared Sub AddLine(data As DataTable, draft As SilaFinancialTxnDraft, book As String, currency As String,
                               tree As Long, account As String, cost As Long, note As String, debit As Decimal, credit As Decimal,
                               header As Boolean, costs As IDictionary(Of Long, String))
        Dim r = data.NewRow()
        r("FinancialTxnID") = draft.FinancialTxnID
        r("DocumentType") = draft.SheetID
        r("QaidID") = draft.QaidID
        r("HeaderTreeID") = draft.HeaderTreeID
        r("TreeID") = tree : r("BranchID") = draft.BranchID : r("DocumentNo") = draft.DocumentNo
        r("DocumentDate") = draft.DocumentDate : r("BookName") = book : r("HeaderAccount") = draft.HeaderTreeName
        ' A cost ID missing from the dictionary, or a dictionary that is Nothing, prints an empty
        ' cost name instead of throwing.
        r("AccountName") = If(account, "") : r("CostName") = If(costs IsNot Nothing AndAlso costs.ContainsKey(cost), costs(cost), "")
        r("Note") = If(note, "") : r("HeaderNote") = draft.Note : r("CurrencyName") = currency
        r("CurrencyRate") = draft.CurrSarf : r("Debit") = debit : r("Credit") = credit
        ' Lines show credit minus debit and the header shows debit minus credit, so each side
        ' reads from its own point of view. For example, a line with Debit 200 and Credit 0 gives
        ' -200, and a header with Debit 200 gives +200.
        r("Amount") = If(header, debit - credit, credit - debit)
        Dim amount = CDec(r("Amount"))
        ' Negative amounts get the outgoing word, positive amounts the incoming word, and zero
        ' gets an empty string.
        r("Direction") = If(amount < 0D, "خروج", If(amount > 0D, "دخول", ""))
        ' The result always has three decimals and uses the current culture's separators; in
        ' en-US, -1234.5 becomes "-1,234.500".
        r("AmountText") = amount.ToString("#,##0.000;-#,##0.000", CultureInfo.CurrentCulture)
        r("IsHeaderRow") = header : r("StateName") = StateText(draft)
        ' The QR payload is the sheet and transaction IDs in invariant digits joined by a hyphen,
        ' so sheet 7 and document 1520 give "7-1520".
        r("QRCode") = $"{draft.SheetID.ToString(CultureInfo.InvariantCulture)}-{draft.FinancialTxnID.ToString(CultureInfo.InvariantCulture)}"
        data.Rows.Add(r)
    End Sub

    ''' <summary>
    ''' بناء مسودة مقروءة فقط من السند المحفوظ بالنسخة الحالية أو المختارة مع تحديد حالة الحذف/القفل/التعليق
    ''' بوضوح في التقرير.
    ''' </summary>
    Public Shared Function Load(cs As String, sheet As Long, document As Long,
                                Optional useStoredLayout As Boolean = True) As RptFinancialVoucher
        ' Passing Nothing skips the authorization callback, so this path reads the voucher without
        ' any caller-supplied check.
        Return LoadAuthorized(cs, sheet, document, useStoredLayout, Nothing)
    End Function

    ''' <summary>
    ''' تحميل مقيّد بتبويب القيود الصحيح؛ التحقق يحدث داخل ترانزكشن القراءة نفسها قبل إرجاع التقرير.
    ''' </summary>
    Friend Shared Function LoadAuthorized(cs As String, sheet As Long, document As Long,
                                          useStoredLayout As Boolean,
                                          authorizeWithin As Action(Of SqlConnection, SqlTransaction)) As RptFinancialVoucher
        ' These locals are filled inside the transaction and used only after it commits, so the
        ' report is built with no connection held open.
        Dim draft As SilaFinancialTxnDraft = Nothing, book = "", currency = "", signature = "",
            creator = "", costs As New Dictionary(Of Long, String), layout As Byte() = Nothing
        Using c As New SqlConnection(cs)
            c.Open()
            Using tx = c.BeginTransaction(IsolationLevel.Serializable)
                ' The callback runs on the same connection and transaction before anything is
                ' read. If it throws, the Using block disposes the uncommitted transaction and
                ' nothing is returned.
                If authorizeWithin IsNot Nothing Then authorizeWithin(c, tx)
                ' يتم تحميل السند بتصحيح الحساب وكلفة الرئيسي نفسها التي خُزّنت عند الإصدار.
                Dim h = Read(c, tx, "SELECT f.*,ISNULL(n.QaidDon,0) AS QaidDon,s.SheetName,c.CurrName," & "ISNULL(t.TreeNum,N'')+N' - '+ISNULL(t.TreeName,N'') AS HeaderAccount," & "ISNULL(u.UserName,N'') AS CreatorName,ISNULL(u.UserSingPath,N'') AS UserSingPath " & "FROM dbo.TblFinancialTxn f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType AND s.DocumentType=25 " & "LEFT JOIN dbo.TblQaidNo n ON n.QaidID=f.QaidID LEFT JOIN dbo.TblTree t ON t.TreeID=f.HeaderTreeID " & "LEFT JOIN dbo.TblCurrency c ON c.CurrID=f.CurrID " &
                    "LEFT JOIN dbo.TblUser u ON u.UserNo=f.SaveUser WHERE f.DocumentType=@s AND f.FinancialTxnID=@id", sheet, document)
                ' Zero rows, from a wrong sheet/ID pair or a sheet whose DocumentType is not 25,
                ' and duplicate rows are both rejected, not guessed at.
                If h.Rows.Count <> 1 Then Throw New InvalidOperationException("لم يتم العثور على السند المحفوظ في هذا الدفتر.")
                Dim r = h.Rows(0)
                draft = New SilaFinancialTxnDraft With {
                    .SheetID = sheet, .FinancialTxnID = document, .DocumentNo = Text(r, "DocumentNo"),
                    .QaidID = CLng(Number(r, "QaidID")), .DocumentDate = Convert.ToDateTime(r("DocumentDate"), CultureInfo.InvariantCulture),
                    .HeaderTreeID = CLng(Number(r, "HeaderTreeID")), .HeaderTreeName = Text(r, "HeaderAccount"),
                    .HeaderTreeCostID = CLng(Number(r, "HeaderTreeCostID")), .BranchID = CLng(Number(r, "BranchID")),
                    .CurrID = CLng(Number(r, "CurrID")), .CurrSarf = Number(r, "CurrSarf"), .Note = Text(r, "Note"),
                    .IsDeleted = Number(r, "Del") <> 0D, .IsLocked = Number(r, "QaidDon") <> 0D, .IsPending = Number(r, "DocumentWait") = 1D
                }
                book = Text(r, "SheetName") : currency = Text(r, "CurrName") : creator = Text(r, "CreatorName") : signature = Text(r, "UserSingPath")
                ' Lines are matched only by QaidID; the @s and @id values are bound but the check
                ' below does the identity test.
                Dim lines = Read(c, tx, "SELECT q.*,ISNULL(t.TreeNum,N'')+N' - '+ISNULL(t.TreeName,N'') AS AccountName," & "ISNULL(c.TreeCostName,N'') AS CostName FROM dbo.TblQaid q LEFT JOIN dbo.TblTree t ON t.TreeID=q.TreeID " & "LEFT JOIN dbo.TblTreeCost c ON c.TreeCostID=q.TreeCostID WHERE q.QaidID=@q ORDER BY q.IDNumber", sheet, document, draft.QaidID)
                For Each d As DataRow In lines.Rows
                    ' Every journal line must carry this voucher's sheet and document IDs. A
                    ' shared or reused QaidID therefore aborts printing instead of mixing in
                    ' another voucher's lines.
                    If Number(d, "DocumentType") <> sheet OrElse Number(d, "DocumentID") <> document Then _
                        Throw New InvalidOperationException("سطور القيد لا تطابق هوية السند؛ لم تتم الطباعة.")
                    Dim cost = CLng(Number(d, "TreeCostID"))
                    ' Cost names are collected from all lines, including header-account lines that
                    ' are skipped below, so the header row's cost can still be looked up. The
                    ' first name seen for an ID wins.
                    If Not costs.ContainsKey(cost) Then costs.Add(cost, Text(d, "CostName"))
                    ' سطر الرئيسي معروض ضمن إجماليات العرض من الهيدر ولا يُضاف هنا للتجنب التكرار.
                    If Number(d, "TreeID") <> draft.HeaderTreeID Then
                        ' Currma feeds Debit and Currda feeds Credit for each non-header line.
                        draft.Lines.Add(New SilaFinancialTxnLine With {
                            .TreeID = CLng(Number(d, "TreeID")), .TreeName = Text(d, "AccountName"),
                            .TreeCostID = cost, .Debit = Number(d, "Currma"), .Credit = Number(d, "Currda"), .Note = Text(d, "Note")
                        })
                    End If
                Next
                ' A voucher whose lines all belong to the header account ends up here too, because
                ' those lines were filtered out.
                If draft.Lines.Count = 0 Then Throw New InvalidOperationException("السند المحفوظ بلا سطور قابلة للطباعة.")
                If useStoredLayout Then
                    Using s As New SqlCommand("SELECT TOP(1) ReportLayout FROM dbo.TblReports WHERE ReportName=@n AND DocumentType=@s", c, tx)
                        s.Parameters.Add("@n", SqlDbType.NVarChar, 200).Value = ReportName
                        s.Parameters.Add("@s", SqlDbType.Int).Value = CInt(sheet)
                        ' TryCast yields Nothing both when no layout row exists and when the
                        ' column is NULL, and BuildReport then keeps the report's built-in layout.
                        layout = TryCast(s.ExecuteScalar(), Byte())
                    End Using
                End If
                ' Commit runs only after every check has passed; the serializable isolation keeps
                ' header, lines and layout consistent with one another for the whole read.
                tx.Commit()
            End Using
        End Using
        ' Branch info is read after the transaction has closed, using the connection string rather
        ' than the open connection. A missing or empty result passes Nothing as the company row.
        Dim si = VelratoBranchInfoProvider.ReadInfoCaptured(draft.BranchID, cs)
        Return BuildReport(draft, book, currency, costs, If(si IsNot Nothing AndAlso si.Rows.Count > 0, si.Rows(0), Nothing),
                           creator, signature, layout)
    End Function

    ''' <summary>
    ''' The report is loaded and configured in full here. On any exception it is disposed and the
    ''' exception is rethrown, so callers never receive a half-built report.
    ''' </summary>
    Public Shared Function BuildReport(draft As SilaFinancialTxnDraft, book As String, currency As String,
                                       costs As IDictionary(Of Long, String), company As DataRow, creator As String,
                                       signature As String, layout As Byte()) As RptFinancialVoucher
        Dim report As New RptFinancialVoucher
        Try
            ' The stored layout is loaded before the data source and parameters are set, because
            ' loading a layout replaces the report's parameters and bindings.
            If layout IsNot Nothing AndAlso layout.Length > 0 Then
                Using stream As New MemoryStream(layout) : report.LoadLayoutFromXml(stream, False) : End Using
            End If
            ' RequestParameters is off so the viewer does not prompt for parameters this method
            ' fills itself.
            report.DataSource = BuildData(draft, book, currency, costs) : report.DataMember = "" : report.RequestParameters = False
            ' Each pair maps a report parameter name to a company-row column. A missing company
            ' row or column gives an empty string.
            For Each m In {New String() {"FatoraTitel", "Titel"}, New String() {"FatoraSubTitel", "SubTitel"},
                New String() {"Adress", "Adress"}, New String() {"FatoraTitel_2", "Titel_2"},
                New String() {"FatoraSubTitel_2", "SubTitel_2"}, New String() {"Adress_2", "Adress_2"},
                New String() {"Note", "Note"}}
                SetParameter(report, m(0), Text(company, m(1)))
            Next
            SetParameter(report, "ReportTitel", "سند مالي — " & book) : SetParameter(report, "TreeName", draft.HeaderTreeName)
            SetParameter(report, "FatoraNote", draft.Note) : SetParameter(report, "UserName", creator)
            SetParameter(report, "CurrencyCaption", CurrencyCaption(currency, draft.CurrSarf))
            SetParameter(report, "StateCaption", "الحالة: " & StateText(draft))
            Dim totals = VelratoFinancialTxnService.ComputeTotals(draft)
            ' Outgoing is shown as the negated debit total and net as credit minus debit. For
            ' example, Debit 300 and Credit 500 give TotalOutgoing -300 and NetAmount 200.
            SetParameter(report, "TotalOutgoing", -totals.Debit) : SetParameter(report, "TotalIncoming", totals.Credit)
            SetParameter(report, "NetAmount", totals.Credit - totals.Debit)
            ' When OBJ is Nothing, the words caption stays empty and the report still prints.
            Dim words = "" : If OBJ IsNot Nothing Then words = "الداخل: " & OBJ.NumericStrings(totals.Credit, currency, "جزء") & "   |   الخارج: " & OBJ.NumericStrings(totals.Debit, currency, "جزء")
            SetParameter(report, "CharTotal", words)
            Dim logo = TryCast(report.FindControl("Logo", True), XRPictureBox), image = Text(company, "ImagePath")
            If logo IsNot Nothing Then
                ' ToArray copies the bindings first so removing entries does not change the
                ' collection being looped over. Removing the [Logo] image binding stops it from
                ' overriding the ImageUrl set next.
                For Each b In logo.ExpressionBindings.Cast(Of ExpressionBinding).ToArray()
                    If b.PropertyName = "ImageSource" AndAlso b.Expression.Trim = "[Logo]" Then logo.ExpressionBindings.Remove(b)
                Next
                ' Logo and signature files are resolved from an "rsc" folder beside the running
                ' assembly.
                If image <> "" Then logo.ImageUrl = Path.Combine(Path.GetDirectoryName(GetType(VelratoFinancialVoucherPrintService).Assembly.Location), "rsc", image)
            End If
            If signature <> "" Then report.UserSingImage.ImageUrl = Path.Combine(Path.GetDirectoryName(GetType(VelratoFinancialVoucherPrintService).Assembly.Location), "rsc", signature)
            report.XrLabel3.Text = Convert.ToString(SystemTypeText2)
            VelratoNumberDisplayHooks.PrepareBound(report)
            VelratoDocumentStateMark.ApplyReportWord(report, VelratoDocumentStateMark.SelectWord(draft.IsDeleted, draft.IsLocked, draft.IsPending))
            Return report
        Catch
            report.Dispose() : Throw
        End Try
    End Function

    Public Shared Function CurrencyCaption(currency As String, rate As Decimal) As String
        ' Tatweel and spaces are removed and the text is uppercased before matching, so "د . ل"
        ' becomes "د.ل" and "lyd" becomes "LYD".
        Dim key = (If(currency, "")).Replace("ـ", "").Replace(" ", "").ToUpperInvariant()
        Dim local = key = "دينار" OrElse key = "د.ل" OrElse key = "دل" OrElse key = "LYD" OrElse
                    key.Contains("دينارليب") OrElse key.Contains("الدينارالليبي") OrElse key.Contains("LIBYANDINAR")
        ' Local dinar captions omit the rate. Other currencies add it with up to four decimals and
        ' no trailing zeros, so 4.8500 prints as "4.85".
        Return "العملة: " & currency & If(local, "", "   |   الصرف: " & rate.ToString("0.####", CultureInfo.InvariantCulture))
    End Function

    Private Shared Function StateText(draft As SilaFinancialTxnDraft) As String
        ' Deleted takes precedence over locked, and locked over pending; a voucher with none of
        ' the three flags is shown as approved.
        Return If(draft.IsDeleted, "محذوف", If(draft.IsLocked, "مقفل", If(draft.IsPending, "معلق — بلا أثر على الأرصدة", "معتمد")))
    End Function

    Private Shared Sub SetParameter(report As XtraReport, name As String, value As Object)
        Dim p = report.Parameters(name) : If p IsNot Nothing Then p.Value = value
    End Sub

    ''' <summary>
    ''' All three parameters are always bound and qaid defaults to 0, so one helper serves both the
    ''' header and the lines queries.
    ''' </summary>
    Private Shared Function Read(c As SqlConnection, tx As SqlTransaction, sql As String, sheet As Long,
                                 document As Long, Optional qaid As Long = 0) As DataTable
        Using cmd As New SqlCommand(sql, c, tx)
            cmd.Parameters.Add("@s", SqlDbType.BigInt).Value = sheet
            cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = document
            cmd.Parameters.Add("@q", SqlDbType.BigInt).Value = qaid
            Dim t As New DataTable : Using a As New SqlDataAdapter(cmd) : a.Fill(t) : End Using : Return t
        End Using
    End Function

    ''' <summary>
    ''' A null row, a missing column or DBNull all give an empty string, which lets optional columns
    ''' and a missing company row be handled the same way.
    ''' </summary>
    Private Shared Function Text(row As DataRow, field As String) As String
        Return If(row Is Nothing OrElse Not row.Table.Columns.Contains(field) OrElse row.IsNull(field), "", Convert.ToString(row(field), CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' As with Text, a missing row, column or value gives 0, so absent IDs become 0 and absent
    ''' flags read as false.
    ''' </summary>
    Private Shared Function Number(row As DataRow, field As String) As Decimal
        Return If(row Is Nothing OrElse Not row.Table.Columns.Contains(field) OrElse row.IsNull(field), 0D, Convert.ToDecimal(row(field), CultureInfo.InvariantCulture))
    End Function
End Class
