' Turns stored documents into PDF bytes for web printing. Kitchen prints already hold built
' reports, which are only rendered and exported. Other documents are chosen by family: financial
' vouchers come from their own loader, while journals and stock counts read a head row and its
' lines in one serializable transaction and check the line count against the head. They then
' capture number formats and pass a list of "field|caption|width" specs to ExportDocumentGrid,
' which builds a right-to-left grid and prints it to PDF. PrintIdentityScope can bind a
' classification-scoped connection string for the print and revoke it on Dispose.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.IO
Imports DevExpress.Utils
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebPrints
    ''' <summary>
    ''' Returns one ticket per input print, in input order, so an empty list gives an empty result.
    ''' CreateDocument must run first because both the page count and the PDF export read the
    ''' generated pages. The printer name is trimmed. The reports are not disposed here.
    ''' </summary>
    Private Shared Function ExportKitchen(ByVal prints As List(Of KitchenPrint)) As List(Of KitchenTicket)
        Dim result As New List(Of KitchenTicket)()
        For Each item In prints
            Call item.Report.CreateDocument()
            result.Add(New KitchenTicket() With {
                .Printer = item.Printer.Trim(),
                .Role = item.Role,
                .Pages = item.Report.Pages.Count,
                .Pdf = ToPdf(item.Report)
            })
        Next
        Return result
    End Function

    ''' <summary>
    ''' Writes the report's already generated PrintingSystem document into a memory buffer and
    ''' returns its bytes, so the caller must have called CreateDocument first.
    ''' </summary>
    Private Shared Function ToPdf(ByVal report As XtraReport) As Byte()
        Using stream As New MemoryStream()
            Call report.PrintingSystem.ExportToPdf(stream)
            Return stream.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Checks the print permission for a family before loading anything. A family string that
    ''' matches none of the three cases is rejected as an invalid envelope.
    ''' </summary>
    Private Shared Function RenderAdditionalDocument(ByVal cs As String, ByVal user As PrintUser, ByVal family As String, ByVal sheet As Long, ByVal document As Long) As Byte()
        Select Case family
            Case "financialtxn"
                Call DemandPrint(user, "accounting.financialtxn.print")
                ' The loader runs VerifyCompound through a callback inside its own connection and
                ' transaction, checking against the user's program row and web permissions. The
                ' report is disposed once ExportPdf has produced the bytes.
                Using report = VelratoFinancialVoucherPrintService.LoadAuthorized(cs, sheet, document, True,
                    Sub(connection, transaction)
                        Call VerifyCompound(connection, transaction, sheet, document, user.Prog, Function(key) user.Web.Can(key))
                    End Sub)
                    Return ExportPdf(report)
                End Using
            Case "journal"
                Return RenderJournalDocument(cs, user, sheet, document)
            Case "count"
                Return RenderCountDocument(cs, user, sheet, document)
            Case Else
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "")
        End Select
    End Function

    Private Shared Function RenderJournalDocument(ByVal cs As String, ByVal user As PrintUser, ByVal sheet As Long, ByVal document As Long) As Byte()
        Call DemandPrint(user, "accounting.journal.print")
        Dim master As DataTable
        Dim head As DataRow
        Dim sub_settings = SilaSubLedgerSettings.Load(cs)
        ' The default "main account" column is the TreeNum-TreeName of the line account's TreeID_3
        ' ancestor from ViewTree. When sub-ledgers are set up and enabled, COALESCE prefers the
        ' control-ancestor name and falls back to that tree ancestor when it is null.
        Dim mainAccount As String = "(SELECT TOP(1) TreeNum+N'-'+TreeName FROM dbo.TblTree WHERE TreeID=(SELECT TOP(1) TreeID_3 FROM dbo.ViewTree WHERE TreeID=q.TreeID))"
        If sub_settings.SchemaReady AndAlso sub_settings.Enabled Then
            mainAccount = "COALESCE(" & SilaSubLedgerDisplay.ControlAncestorNameSql("q.TreeID") & "," & mainAccount & ")"
        End If
        Dim format As VelratoNumberFormat.Snapshot
        Dim debit As Decimal
        Dim credit As Decimal
        Dim amountLine As String
        Dim head_line As String
        Using connection As SqlConnection = OpenFinancialPrintConnection(cs, user)
            ' The head and its lines are read in one serializable transaction, so the line-count
            ' comparison below sees a consistent snapshot.
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Dim heads As DataTable = VelratoStoreRepository.Table(connection, transaction,
                                                              "SELECT j.*,s.QaidDocumentSing FROM sila_web.v1_journals j JOIN dbo.TblSheet s ON s.SheetID=j.SheetID WHERE j.SheetID=@s AND j.DocumentID=@id",
                                                              New Object() {"@s", sheet, "@id", document})
                ' Exactly one head row is required, so a missing document and a duplicated key are
                ' both reported as not found.
                If heads.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_PRINT_NOT_FOUND", "")
                head = heads.Rows(0)
                ' The same ordering expression feeds both ROW_NUMBER and the final ORDER BY, so
                ' GridIndex counts up 1, 2, 3 in the printed row order.
                Dim lineOrder As String = VelratoDocumentLineOrder.OrderSql(connection, transaction, False, "q")
                master = VelratoStoreRepository.Table(connection, transaction,
                                                              "SELECT ROW_NUMBER() OVER(ORDER BY " & lineOrder & ") GridIndex,q.Currma,q.Currda,q.ma,q.da,q.CurrID,q.CurrSarf,q.Note,t.TreeNum+N'-'+t.TreeName TreeName," & mainAccount &
                                                              " TreeParentName,c.CurrName,CONVERT(nvarchar(30),co.TreeCostID)+N'-'+co.TreeCostName TreeCostName,p.ProjectName,CONVERT(nvarchar(30),w.GarmetraAmalID)+N' - '+w.GarmetraAmalName GarmetraAmalName,q.GarmetraAmalHarakaType" &
                                                              " FROM dbo.TblQaid q LEFT JOIN dbo.TblTree t ON t.TreeID=q.TreeID" &
                                                              " LEFT JOIN dbo.TblCurrency c ON c.CurrID=q.CurrID" &
                                                              " LEFT JOIN dbo.TblTreeCost co ON co.TreeCostID=q.TreeCostID" &
                                                              " LEFT JOIN dbo.TblProject p ON p.ProjectID=q.ProjectID" &
                                                              " LEFT JOIN dbo.TblGarmetraAmal w ON w.GarmetraAmalID=q.GarmetraAmalID" &
                                                              " WHERE q.QaidID=@q AND ISNULL(q.Del,0)<>1 ORDER BY " & lineOrder, New Object() {"@q", CLng(head("QaidID"))})
                ' Deleted lines (Del=1) are excluded, so the document is refused if no lines
                ' remain or their count differs from the head's LineCount. For example, a head
                ' showing 4 with 3 visible lines is rejected.
                If master.Rows.Count = 0 OrElse master.Rows.Count <> CInt(head("LineCount")) Then Throw New SilaWebRejection("WEB_PRINT_NOT_FOUND", "")
                transaction.Commit()
            End Using
        End Using
        ' Formats are read only after the data transaction has closed. Unreadable settings stop
        ' the print rather than falling back silently.
        format = VelratoNumberFormat.Capture(cs)
        If Not format.IsReadable Then Throw New SilaWebRejection("WEB_PRINT_SETTINGS_MISSING", "")
        ' Totals use the system-currency columns ma/da, not the per-currency Currma/Currda. Lines
        ' with ma 100 and 50 give debit 150, printed as "150.000" under the default n3 amount
        ' format in the current culture.
        debit = master.Rows.Cast(Of DataRow)().Sum(Function(line) Num(line, "ma"))
        credit = master.Rows.Cast(Of DataRow)().Sum(Function(line) Num(line, "da"))
        amountLine = "إجمـالي المدين : " &
        debit.ToString(format.ResolveFormat(VelratoNumberKind.Amount, "n3"), CultureInfo.CurrentCulture) &
        "      إجمـالي الدائـن : " &
        credit.ToString(format.ResolveFormat(VelratoNumberKind.Amount, "n3"), CultureInfo.CurrentCulture)
        head_line = "تسلسل " & Txt(head, "SheetName") & " [ رقم : " & Txt(head, "DocumentNo") & " ] - [ قيد رقم : " & Txt(head, "QaidID") & " ] - [ تاريخ القيد : " & CDate(head("DocumentDate")).ToString("yyyy-MM-dd") & " ] | " & Txt(head, "Note")
        ' When any line's currency name differs from the user's system currency name, a second
        ' title line is added flagging a multi-currency entry.
        If master.Rows.Cast(Of DataRow)().Any(Function(row) Txt(row, "CurrName") <> user.SysCurrName) Then head_line &= vbLf & "قيد مالي بأكثر من عملة"
        ' The journal grid receives QaidDocumentSing as the signature text. It is marked pending
        ' when the head's DocumentWait equals 1.
        Return ExportDocumentGrid(master,
            {"GridIndex|ت.م|45",
            "TreeName|اسم الحساب|210",
            "Currma|مدين|95",
            "Currda|دائن|95",
            "CurrName|العملة|80",
            "CurrSarf|سعر الصرف|75",
            "ma|مدين - " & user.SysCurrName & "|95",
            "da|دائن - " & user.SysCurrName & "|95",
            "TreeParentName|" & If(sub_settings.SchemaReady AndAlso sub_settings.Enabled, "الحساب الإجمالي", "الحساب الرئيسي") & "|150",
            "TreeCostName|مركز التكلفة|110",
            "ProjectName|المشروع|110",
            "GarmetraAmalName|أمر العمل|110",
            "GarmetraAmalHarakaType|نوع الحركة|85",
            "Note|البيان|200"}, format, head_line, amountLine, Txt(head, "QaidDocumentSing"), Num(head, "DocumentWait") = 1D, True)
    End Function

    Private Shared Function RenderCountDocument(ByVal cs As String, ByVal user As PrintUser, ByVal sheet As Long, ByVal document As Long) As Byte()
        Call DemandPrint(user, "inventory.countmemo.print")
        Dim master As DataTable
        Dim head As DataRow
        ' Cost figures need both the web price permission and the legacy execute permission.
        ' Book-balance figures need only the balance permission.
        Dim showBook As Boolean = user.Web.Can("inventory.balance.access")
        Dim showCost As Boolean = user.Web.Can("sales.showprice.access") AndAlso SilaPermissionEvaluator.EvaluateLegacyPermissionFor(user.Web.Subject, "BarMojmalDakhl", False).ExecuteAllowed
        Dim columns As List(Of String)
        Dim format As VelratoNumberFormat.Snapshot
        Using connection As SqlConnection = OpenFinancialPrintConnection(cs, user)
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Dim heads = VelratoStoreRepository.Table(connection, transaction, "SELECT * FROM sila_web.v1_count_sessions WHERE SheetID=@s AND SessionID=@id", New Object() {"@s", sheet, "@id", document})
                If heads.Rows.Count <> 1 Then Throw New SilaWebRejection("WEB_PRINT_NOT_FOUND", "")
                head = heads.Rows(0)
                ' Hidden figures are turned into NULL inside the query, not just left out of the
                ' column list, so they never reach the DataTable. AljardQema needs both flags.
                ' Lines are limited to those in the visible count-lines view for this session.
                master = VelratoStoreRepository.Table(connection, transaction,
                             "SELECT l.ItemID,l.ItemName,l.UnitName,l.SlahiaDate,l.PhysicalKmia,l.KmiaJard,l.TreeCostName,l.Note,l.CountDate,l.CountTime," &
                             "CASE WHEN @book=1 THEN l.BookKmia END BookKmia,CASE WHEN @book=1 THEN l.Ajez END Ajez,CASE WHEN @book=1 THEN l.Zyada END Zyada," &
                             "CASE WHEN @cost=1 THEN l.ItemCost END ItemCost,CASE WHEN @cost=1 AND @book=1 THEN l.AljardQema END AljardQema" &
                             " FROM sila_web.v1_count_lines visible JOIN dbo.TblItemJardMemoLine l ON l.JardSessionLineID=visible.LineID AND l.SessionID=visible.SessionID WHERE visible.SessionID=@id ORDER BY l.ItemName,l.SlahiaDate,l.JardSessionLineID",
                             New Object() {"@id", document, "@book", showBook, "@cost", showCost})
                ' As with journals, the document is refused when it has no lines or their count
                ' differs from the head's CountedLines.
                If master.Rows.Count = 0 OrElse master.Rows.Count <> CInt(head("CountedLines")) Then Throw New SilaWebRejection("WEB_PRINT_NOT_FOUND", "")
                transaction.Commit()
            End Using
        End Using
        ' The column order is fixed identity columns, then optional cost, optional book balance,
        ' the two physical counts, and the book-dependent shortage and surplus. The difference
        ' value is added only when both cost and book are allowed, matching the NULLs produced by
        ' the query.
        columns = New List(Of String) From {"ItemID|رقم الصنف|80", "ItemName|اسم الصنف|230", "UnitName|الوحدة|85", "SlahiaDate|الصلاحية|95", "TreeCostName|مركز التكلفة|130"}
        If showCost Then
            columns.Add("ItemCost|سعر التكلفة|90")
        End If
        If showBook Then
            columns.Add("BookKmia|الرصيد وقت العد|105")
        End If
        columns.Add("PhysicalKmia|العد الفعلي|90")
        columns.Add("KmiaJard|العد الفعلي بالأساس|120")
        If showBook Then
            columns.Add("Ajez|العجز|90")
            columns.Add("Zyada|الزيادة|90")
            If showCost Then
                columns.Add("AljardQema|قيمة الفرق|105")
            End If
        End If
        columns.Add("CountDate|تاريخ العد|125")
        columns.Add("Note|ملاحظة|160")
        format = VelratoNumberFormat.Capture(cs)
        If Not format.IsReadable Then Throw New SilaWebRejection("WEB_PRINT_SETTINGS_MISSING", "")
        ' The title holds the sheet name and the session number in invariant digits, with the
        ' store name on a second line. Empty footer and signature suppress those areas. Any status
        ' other than "Approved" prints as pending.
        Return ExportDocumentGrid(master, columns.ToArray(), format, Txt(head, "SheetName") & " — بنود العد المحفوظة رقم " & document.ToString(CultureInfo.InvariantCulture) & vbLf & Txt(head, "StoreName"), "", "", Txt(head, "SessionStatus") <> "Approved", False)
    End Function

    ''' <summary>
    ''' Builds an off-screen grid over the data, shows only the spec columns in spec order, applies
    ''' number and date formats, and prints it landscape and right-to-left into a PDF byte array.
    ''' </summary>
    Private Shared Function ExportDocumentGrid(ByVal data As DataTable, ByVal columns As String(), ByVal formats As VelratoNumberFormat.Snapshot, ByVal title As String, ByVal footer As String, ByVal signature As String, ByVal pending As Boolean, ByVal journal As Boolean) As Byte()
        Using printer As New PrintingSystem()
            Using grid As New GridControl()
                Dim view As New GridView(grid)
                grid.MainView = view
                grid.DataSource = data
                If Not grid.ViewCollection.Contains(view) Then grid.ViewCollection.Add(view)
                ' The grid width is the sum of the spec widths, for example 45+210+95 = 350. Each
                ' spec needs a third, integer part, otherwise Parse or the index throws.
                grid.Width = columns.Sum(Function(spec) Integer.Parse(spec.Split("|"c)(2), CultureInfo.InvariantCulture))
                grid.RightToLeft = RightToLeft.Yes
                ' A BindingContext lets the grid bind to the DataTable without a hosting form.
                ' ForceInitialize then generates one column per data field.
                grid.BindingContext = New BindingContext()
                grid.ForceInitialize()
                view.OptionsView.ShowGroupPanel = False
                view.OptionsPrint.AutoWidth = True
                view.OptionsView.ColumnHeaderAutoHeight = DevExpress.Utils.DefaultBoolean.True
                view.OptionsView.RowAutoHeight = True
                view.OptionsView.ColumnAutoWidth = False
                view.OptionsPrint.UsePrintStyles = True
                view.AppearancePrint.HeaderPanel.TextOptions.WordWrap = WordWrap.Wrap
                view.AppearancePrint.HeaderPanel.TextOptions.Trimming = Trimming.None
                view.AppearancePrint.HeaderPanel.TextOptions.HAlignment = HorzAlignment.Center
                view.AppearancePrint.HeaderPanel.TextOptions.VAlignment = VertAlignment.Center
                view.AppearancePrint.HeaderPanel.Options.UseTextOptions = True
                view.AppearancePrint.Row.TextOptions.WordWrap = WordWrap.Wrap
                view.AppearancePrint.Row.TextOptions.Trimming = Trimming.None
                view.AppearancePrint.Row.Options.UseTextOptions = True
                ' A single memo editor is shared by all string columns so that long text wraps
                ' onto several lines when RowAutoHeight sizes the printed rows.
                Dim memoEdit As New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
                grid.RepositoryItems.Add(memoEdit)
                view.Appearance.HeaderPanel.TextOptions.WordWrap = WordWrap.Wrap
                view.ColumnPanelRowHeight = 55
                ' Every generated column is hidden first, so only fields named in the spec list
                ' appear, positioned by VisibleIndex.
                For Each column As GridColumn In view.Columns
                    column.Visible = False
                Next
                For position As Integer = 0 To columns.Length - 1
                    Dim parts As String() = columns(position).Split("|"c)
                    Dim column As GridColumn = view.Columns.ColumnByFieldName(parts(0))
                    ' A spec naming a field that the query did not return stops the print, so spec
                    ' field names must match the SELECT aliases.
                    If column Is Nothing Then Throw New SilaWebRejection("WEB_PRINT_NOT_FOUND", "")
                    column.Caption = parts(1)
                    column.Width = Integer.Parse(parts(2), CultureInfo.InvariantCulture)
                    column.VisibleIndex = position
                    ' Several captions are split onto two lines to fit the 55-unit header height.
                    ' For ma/da, "debit - currency" becomes the label above the currency name.
                    If column.FieldName = "ma" OrElse column.FieldName = "da" Then column.Caption = column.Caption.Replace(" - ", vbCrLf)
                    If column.FieldName = "CurrSarf" Then column.Caption = "سعر" & vbCrLf & "الصرف"
                    If column.FieldName = "BookKmia" Then column.Caption = "الرصيد" & vbCrLf & "وقت العد"
                    If column.FieldName = "KmiaJard" Then column.Caption = "العد الفعلي" & vbCrLf & "بالأساس"
                    If column.FieldName = "ItemCost" Then column.Caption = "سعر" & vbCrLf & "التكلفة"
                    column.AppearanceHeader.Options.UseTextOptions = True
                    column.AppearanceCell.Options.UseTextOptions = True
                    If data.Columns(column.FieldName).DataType Is GetType(String) Then column.ColumnEdit = memoEdit
                    column.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Center
                    column.AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap
                    column.AppearanceCell.TextOptions.WordWrap = WordWrap.Wrap
                    If data.Columns(column.FieldName).DataType Is GetType(Date) Then
                        column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
                        column.DisplayFormat.FormatString = "yyyy-MM-dd"
                    End If
                    column.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Center
                    ' Only the listed fields get numeric display formats; other columns keep their
                    ' default display. Rates default to n4 and every other kind to n3 when the
                    ' settings give no format. Only the display changes, not the values.
                    Dim numberKind As VelratoNumberKind? = Nothing
                    Select Case column.FieldName
                        Case "Currma", "Currda", "ma", "da", "AljardQema"
                            numberKind = VelratoNumberKind.Amount
                        Case "CurrSarf"
                            numberKind = VelratoNumberKind.Rate
                        Case "ItemCost"
                            numberKind = VelratoNumberKind.Cost
                        Case "PhysicalKmia", "KmiaJard", "BookKmia", "Ajez", "Zyada"
                            numberKind = VelratoNumberKind.Quantity
                    End Select
                    If numberKind.HasValue Then
                        column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                        column.DisplayFormat.FormatString = formats.ResolveFormat(numberKind.Value, If(numberKind.Value = VelratoNumberKind.Rate, "n4", "n3"))
                    End If
                Next
                ' The create, refresh and layout calls make the grid reflect the column changes
                ' before the printable link captures it.
                grid.CreateControl()
                grid.ForceInitialize()
                grid.RefreshDataSource()
                view.RefreshData()
                view.LayoutChanged()
                Dim link = New PrintableComponentLink(printer) With {.Component = grid, .Landscape = True, .RightToLeftLayout = True}
                printer.Links.Add(link)
                SilaGridPrint.PrepareRightToLeft(link)
                link.Margins.Top = 5
                link.Margins.Left = 5
                link.Margins.Right = 5
                ' The large bottom margin leaves room for the signature drawn in the marginal
                ' footer.
                link.Margins.Bottom = 100
                ' The title is drawn across the full page width in an 80-unit band. The footer
                ' uses a 70-unit band. The signature starts three quarters of the way across, so a
                ' client width of 1000 gives x = 750.
                AddHandler link.CreateReportHeaderArea, Sub(area, e) e.Graph.DrawString(title, System.Drawing.Color.Black, New System.Drawing.RectangleF(0, 0, e.Graph.ClientPageSize.Width, 80), DevExpress.XtraPrinting.BorderSide.None)
                If footer <> "" Then
                    AddHandler link.CreateReportFooterArea, Sub(area, e) e.Graph.DrawString(footer, System.Drawing.Color.Black, New System.Drawing.RectangleF(0, 0, e.Graph.ClientPageSize.Width, 70), DevExpress.XtraPrinting.BorderSide.None)
                End If
                If signature <> "" Then
                    AddHandler link.CreateMarginalFooterArea, Sub(area, e) e.Graph.DrawString(signature, System.Drawing.Color.Black, New System.Drawing.RectangleF((e.Graph.ClientPageSize.Width / 4.0) * 3, 0, e.Graph.ClientPageSize.Width, 30), DevExpress.XtraPrinting.BorderSide.None)
                End If
                link.CreateDocument()
                ' The state mark is applied after the pages exist, with the pending word or an
                ' empty string, and then the whole printing system is exported.
                VelratoDocumentStateMark.ApplyPrintingWord(printer, If(pending, "معلق", ""))
                Using outer As New MemoryStream()
                    printer.ExportToPdf(outer)
                    Return outer.ToArray()
                End Using
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Holds the identity, branch scope, settings rows and system currency that the renderers read.
    ''' SysCurrID defaults to 1, and the string fields default to empty.
    ''' </summary>
    Friend NotInheritable Class PrintUser
        Public SessionID As Guid = Guid.Empty
        Public BalanceScopeLabel As String = ""
        Public BalanceScopeBranchID As Long
        Public StatementBranchID As Long
        Public Web As SilaWebRequests.WebUser
        Public Name As String = ""
        Public SignPath As String = ""
        Public Security As DataRow
        Public Prog As DataRow
        Public SysCurrID As Long = 1
        Public SysCurrName As String = ""
    End Class

    Friend NotInheritable Class PrintIdentityScope
        Implements IDisposable

        Friend ReadOnly ConnectionString As String
        Friend ReadOnly User As PrintUser
        Private ReadOnly ownsCapability As Boolean
        Private disposed As Boolean

        ''' <summary>
        ''' The classification flag is read by a query that returns 0 when the column does not
        ''' exist; its inner SELECT runs through sp_executesql, so the batch still compiles without
        ''' that column. The permission generation is captured before the user is loaded. If the
        ''' user's program row then reports classification enabled while the first read said off,
        ''' the setting changed mid-setup and the constructor throws instead of binding.
        ''' </summary>
        Friend Sub New(ByVal source As String, ByVal actor As Long)
            Dim protected_mode As Boolean = False
            Dim generation As String
            Using connection = New SqlConnection(source)
                connection.Open()
                protected_mode = Convert.ToInt32(VelratoStoreRepository.Scalar(connection, Nothing,
                                    "IF COL_LENGTH(N'dbo.TblProgSetting',N'DocumentClassificationEnabled') IS NULL SELECT 0 ELSE EXEC sys.sp_executesql N'SELECT ISNULL((SELECT TOP(1) CONVERT(int,ISNULL(DocumentClassificationEnabled,0)) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber),0)'",
                                    New Object() {}), CultureInfo.InvariantCulture) = 1
            End Using
            generation = If(protected_mode, SilaPermissionPriorPolicyStore.CurrentNativeGeneration(source, actor), "")
            Me.User = LoadPrintUser(source, actor)
            Me.ConnectionString = source
            If SilaDocumentClassification.IsEnabled(Me.User.Prog) Then
                If Not protected_mode Then Throw New DBConcurrencyException("تغير إعداد حماية المستندات أثناء تجهيز الطباعة.")
                ' Replaces the connection string with one bound to the user's clearance and the
                ' captured generation. Later queries through ConnectionString therefore run under
                ' that scope, and Dispose must revoke it.
                Me.ConnectionString = SilaDocumentClassificationSession.BindWorker(source, actor, SilaDocumentClassification.Clearance(Function(key) Me.User.Web.Can(key)), generation)
                Me.ownsCapability = True
            End If
        End Sub

        ''' <summary>
        ''' Dispose is idempotent and does nothing beyond the flag unless the constructor bound a
        ''' capability. ClearPool runs in Finally, so pooled connections for the bound string are
        ''' dropped even if Revoke throws.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If Me.disposed Then Return
            Me.disposed = True
            If Not Me.ownsCapability Then Return
            Try
                SilaDocumentClassificationSession.Revoke(Me.ConnectionString)
            Finally
                Using connection = New SqlConnection(Me.ConnectionString)
                    SqlConnection.ClearPool(connection)
                End Using
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Carries a report's result between steps. Columns and Data start empty, the other reference
    ''' fields stay Nothing until assigned, and the two text fields start empty.
    ''' </summary>
    Friend NotInheritable Class ReportResult
        Public Entry As DataRow
        Public Columns As New List(Of JObject)()
        Public Shown As Dictionary(Of String, Object)
        Public Truncated As Boolean
        Public Data As New DataTable()
        Public Raw As DataTable
        Public FinancialScope As String = ""
        Public StatementTotals As DataTable
        Public StatementCurrencyName As String = ""
        Public NativeStatement As SilaWebNativeStatement
        Public NativeSourceRows As DataTable
        Public NativeAccount As SilaAccountBalanceReportResult
        Public NativeCatalogContext As VelratoReportStudioContext
    End Class

End Class
