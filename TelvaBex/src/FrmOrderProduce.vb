' Loads one sales order's header, its manufactured lines that still have quantity left to produce,
' a suggested finished-goods store and the available receipt books on a background task, then
' shows them in a grid where the user types this receipt's quantities. On create, each quantity is
' checked against the line's remaining quantity unless the user may overdeliver, scaled by the
' line's unit factor, and passed to VelratoOrderDocumentFactory.CreateFromSource inside one
' transaction that commits only when a document is created. The loader fills _lines, _storeId,
' _books, _targetBook and _bookFixed, and the store, book and create handlers read them. _loading
' stops a second load from starting while one runs and makes create do nothing during a load.
' After a successful create the form loads again, so the grid and its defaults are rebuilt.
Imports System.Data.SqlClient
Imports System.Globalization
Imports DevExpress.XtraEditors

''' <summary>
''' تسجيل إنتاج — نافذة تُسجَّل فيها كميات المنتج من كل صنف بالأمر، وعند الإنشاء يُنشأ إذن استلام إنتاج
''' معلّق ببند لكل صنف بنفس الكمية المسجلة (حسب وحدة البند)، مقيّدة بالمتبقي للتصنيع. النافذة لا تسجّل
''' الإنتاج نفسه: إذن استلام الإنتاج يعتمده أمين المخزن فيدخل الإنتاج المخزن. الدفتر المُنشأ يختاره
''' المستخدم من دفاتر الإنشاء؛ ويُفرض دفتر استلام الإنتاج إن وُجد في «إعدادات النظام».
''' </summary>
Partial Public Class FrmOrderProduce
    ''' <summary>معرّف دفتر أمر البيع.</summary>
    Private ReadOnly _sheetId As Long
    ''' <summary>معرّف مستند أمر البيع.</summary>
    Private ReadOnly _fatoraId As Long
    ''' <summary>بنود المنتجات ذات المتبقي للتصنيع (كما حُسبت عند التحميل).</summary>
    Private ReadOnly _lines As New List(Of VelratoOrderLineProgress)
    ''' <summary>يمنع تحميل متداخل عند الضغط السريع.</summary>
    Private _loading As Boolean
    ''' <summary>هل المستخدم مُفوَّض على تجاوز الكمية المطلوبة للبند — يُحدَّد من الصلاحيات عند كل تحميل.</summary>
    Private _mayOverdeliver As Boolean
    ''' <summary>معرّف مخزن الإنتاج التام المقترح (من دفتر استلام الإنتاج أو من فاتورة أمر البيع).</summary>
    Private _storeId As Long
    ''' <summary>الدفتر المختار لإذن استلام الإنتاج داخل دورة الأوامر.</summary>
    Private _targetBook As VelratoOrderTargetBook
    ''' <summary>الدفاتر المتاحة لإنشاء إذن استلام الإنتاج داخل دورة الأوامر.</summary>
    Private _books As New List(Of VelratoOrderTargetBook)
    ''' <summary>يمنع اختيار غير دفتر الإنتاج عند ضبطه في الإعدادات.</summary>
    Private _bookFixed As Boolean
    ''' <summary>
    ''' Only stores the order's book id and document id; all data loading waits for the Load event.
    ''' </summary>
    Public Sub New(sheetId As Long, fatoraId As Long)
        InitializeComponent()
        _sheetId = sheetId
        _fatoraId = fatoraId
    End Sub
    ''' <summary>
    ''' Current user id, taken from the global User through OBJ.ToDec. It is passed both when
    ''' listing the allowed books and when creating the document.
    ''' </summary>
    Private Shared ReadOnly Property Actor As Long
        Get
            Return CLng(OBJ.ToDec(User, Nothing))
        End Get
    End Property

    ''' <summary>
    ''' Picks the first receipt type before loading; BtnCreate later reads this index and turns a
    ''' missing selection into 0.
    ''' </summary>
    Private Sub FrmOrderProduce_Load(sender As Object, e As EventArgs) Handles Me.Load
        EstelamTypeEditor.SelectedIndex = 0
        ShowProduce()
    End Sub
    ''' <summary>اختيار مخزن الإنتاج التام بنافذة البحث.</summary>
    Private Sub StoreName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles StoreName.ButtonClick
        ' The query returns StoreID as both the i and no columns, so the number FrmSearch hands
        ' back is the store id itself.
        Using p As New FrmSearch
            p.Query = "SELECT StoreID AS i,StoreID AS no,StoreName AS name FROM TblStore ORDER BY StoreID"
            p.Text = "الـرجـاء إخـتـيـار مخـزـن"
            p.GridView1.Columns.ColumnByName("colName").Caption = "اسـم المخزن"
            p.ShowDialog(Me)
            ' A returned number of 0 means the search closed without a choice, and the current
            ' store is kept.
            If p.ReturnedNo = 0 Then Return
            ' This value goes into the request's StoreID; the next ShowProduce replaces it with
            ' the default store again.
            _storeId = CLng(OBJ.ToDec(p.ReturnedNo, Nothing))
            ' The combo holds only one entry, the chosen store's name, because the id lives in
            ' _storeId.
            StoreName.Properties.Items.Clear()
            StoreName.Properties.Items.Add(p.ReturnedName)
            StoreName.SelectedIndex = 0
        End Using
    End Sub
    ''' <summary>
    ''' اختيار دفتر إذن استلام الإنتاج داخل دورة الأوامر عند تعدد الدفاتر وبلا دفتر محدد — بنافذة البحث
    ''' لا بقائمة منسدلة.
    ''' </summary>
    Private Sub BookName_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles BookName.ButtonClick
        ' Matches the rule in ShowProduce: choosing is possible only when the book is not fixed by
        ' settings and there is more than one book.
        If Not BookName.Enabled OrElse _books.Count <= 1 Then Return
        Using p As New FrmSearch
            ' Builds an in-memory table with the same i/no/name columns the store search uses, so
            ' FrmSearch can list the books without a query.
            Dim t As New DataTable
            t.Columns.Add("i", GetType(Long))
            t.Columns.Add("no", GetType(Long))
            t.Columns.Add("name", GetType(String))
            For Each b In _books
                t.Rows.Add(b.SheetID, b.SheetID, b.SheetName)
            Next
            p.DT = t
            p.Text = "الـرجـاء إخـتـيـار دفـتـر"
            p.GridView1.Columns.ColumnByName("colName").Caption = "اسـم الدفتر"
            p.ShowDialog(Me)
            If p.ReturnedNo = 0 Then Return
            Dim selectedId As Long = CLng(OBJ.ToDec(p.ReturnedNo, Nothing))
            ' Finds the chosen book by its SheetID in the loaded list.
            _targetBook = _books.FirstOrDefault(Function(book) book.SheetID = selectedId)
        End Using
        ' If no listed book has the returned id, the combo is left as it was.
        If _targetBook Is Nothing Then Return

        ' The combo is refilled from _books, so an item's index equals its position in that list.
        BookName.Properties.Items.Clear()
        For Each book In _books
            BookName.Properties.Items.Add(book.SheetName)
        Next
        ' Math.Max turns a not-found IndexOf result of -1 into 0.
        BookName.SelectedIndex = Math.Max(0, _books.IndexOf(_targetBook))
    End Sub
    Private Sub ProduceView_CustomDrawEmptyForeground(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs) Handles ProduceView.CustomDrawEmptyForeground
        ' Draws the message only for a bound but empty grid; before the first load finishes
        ' DataSource is Nothing and the default painting is kept.
        If ProduceView.RowCount > 0 OrElse ProduceGrid.DataSource Is Nothing Then Return
        Dim bounds = e.Bounds
        ' Falls back to the grid's client area when the event supplies an empty rectangle.
        If bounds.Width <= 0 OrElse bounds.Height <= 0 Then
            bounds = ProduceGrid.ClientRectangle
        End If
        Using font As New Font("Segoe UI", 12, FontStyle.Regular)
        Using brush As New SolidBrush(VelratoWorkspaceThemeHelper.GetMutedTextColor(VelratoWorkspaceThemeHelper.WindowColor))
        ' Right-to-left text centred both ways, matching the Arabic message.
        Using format As New StringFormat(StringFormatFlags.DirectionRightToLeft) With {
            .Alignment = StringAlignment.Center,
            .LineAlignment = StringAlignment.Center
        }
            e.Graphics.DrawString("لا توجد أصناف إنتاج متبقية في هذا الأمر.", font, brush, New RectangleF(bounds.Left, bounds.Top, bounds.Width, bounds.Height), format)
        End Using
        End Using
        End Using
        ' Marks the painting as done so the grid does not draw its default empty view over the
        ' message.
        e.Handled = True
    End Sub
    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Close()
    End Sub
    ''' <summary>
    ''' Escape closes the form whichever control has focus; other keys follow normal handling.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        If keyData = Keys.Escape Then
            Close()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
    ''' <summary>
    ''' Loads or reloads everything the form shows. Data work runs in Task.Run and the controls are
    ''' filled after the Await on the UI thread.
    ''' </summary>
    Private Async Sub ShowProduce()
        ' Re-entry guard: a load already in progress makes this call return at once.
        If _loading Then Return
        _loading = True
        ' Create stays off until the end of the load confirms that rows exist and a book was
        ' found.
        BtnCreate.Enabled = False
        StatusLabel.Text = "جاري التحميل..."

        ' The connection string and branch condition are read on the UI thread; the background
        ' task opens its own connection from that string.
        Dim connectionString As String = OBJ.SQLconn.ConnectionString
        Dim branchCondition As String = VelratoBranchScope.SheetCondition("BranchID")
        Try
            Dim documentNo As String = String.Empty
            Dim customerName As String = String.Empty
            Dim workOrderDisplay As String = String.Empty
            Dim storeDisplay As String = String.Empty
            Dim unitNameById As New Dictionary(Of Long, String)
            ' These locals are filled inside the task and applied to controls only after the
            ' Await.
            Await Task.Run(Sub()
                               Using connection As New SqlConnection(connectionString)
                                   connection.Open()
                                   ' Header lookup uses the book id as DocumentType and the
                                   ' document id as FatoraID, ignores rows flagged deleted, and
                                   ' returns the document number, the party name from TblTree and
                                   ' the order's store.
                                   Dim header = SilaOrderWorkflowSql.Query(
                                       connection,
                                       Nothing,
                                       "SELECT TOP(1) ISNULL(CONVERT(nvarchar(50),f.DocumentNo),N'') AS DocumentNo,ISNULL(tr.TreeName,N'') AS PartyName,ISNULL(f.StoreID,0) AS StoreID FROM dbo.TblFatora f LEFT JOIN dbo.TblTree tr ON tr.TreeID=f.TreeID WHERE f.DocumentType=@d AND f.FatoraID=@f AND ISNULL(f.Del,0)<>1",
                                       "@d", _sheetId, "@f", _fatoraId)
                                   ' With no header the task stops early and lines, store and
                                   ' books keep their earlier values; on a first load this leaves
                                   ' an empty grid and the no-items status.
                                   If header.Rows.Count = 0 Then
                                       Return
                                   End If
                                   documentNo = Convert.ToString(header.Rows(0)("DocumentNo"), CultureInfo.InvariantCulture).Trim()
                                   customerName = Convert.ToString(header.Rows(0)("PartyName"), CultureInfo.InvariantCulture).Trim()
                                   ' A blank document number falls back to the document id, for
                                   ' example id 1234 is shown as "1234".
                                   If documentNo = String.Empty Then
                                       documentNo = _fatoraId.ToString(CultureInfo.InvariantCulture)
                                   End If
                                   Dim workOrderId = SilaOrderWorkOrderService.FindForOrder(connection, Nothing, _sheetId, _fatoraId)
                                   ' Without a work order the name stays empty, and the display
                                   ' later shows a placeholder instead.
                                   If workOrderId > 0 Then
                                       workOrderDisplay = Convert.ToString(SilaOrderWorkflowSql.Scalar(connection, Nothing, "SELECT ISNULL(GarmetraAmalName,N'') FROM dbo.TblGarmetraAmal WHERE GarmetraAmalID=@id", "@id", workOrderId), CultureInfo.InvariantCulture).Trim()
                                   End If
                                   ' Keeps only lines of ItemType 3 with something left to
                                   ' produce; a line ordered 10 with 10 already produced has 0
                                   ' remaining and is dropped.
                                   _lines.Clear()
                                   For Each line In SilaOrderFulfilmentService.LineProgress(connection, Nothing, _sheetId, _fatoraId)
                                       If line.ItemType = 3 AndAlso line.RemainingToProduce > 0D Then _lines.Add(line)
                                   Next
                                   ' Distinct unit ids joined by commas, for example units 5, 5
                                   ' and 7 give "5,7"; with no lines the string is empty and the
                                   ' unit query is skipped.
                                   Dim unitIds As String = String.Join(",", _lines.Select(Function(line) line.UnitID.ToString(CultureInfo.InvariantCulture)).Distinct().ToArray())
                                   If unitIds <> String.Empty Then
                                       For Each unit As DataRow In SilaOrderWorkflowSql.Query(connection, Nothing, "SELECT UnitID,ISNULL(UnitName,N'') AS UnitName FROM dbo.TblUnity WHERE UnitID IN (" & unitIds & ")").Rows
                                           ' Unit names are looked up by id when the grid rows are
                                           ' built.
                                           unitNameById(SilaOrderWorkflowSql.ToLong(unit("UnitID"))) = Convert.ToString(unit("UnitName"), CultureInfo.InvariantCulture).Trim()
                                       Next
                                   End If
                                   Dim settings = VelratoOrderWorkflowSettings.Read(connection, Nothing)
                                   ' Store choice: first the store tied to the configured
                                   ' production book, then, when that gives 0 or less, the store
                                   ' saved on the order itself.
                                   Me._storeId = SilaOrderWorkOrderService.ProductionStoreOf(connection, Nothing, settings.ProductionSheet)
                                   If _storeId <= 0 Then _storeId = SilaOrderWorkflowSql.ToLong(header.Rows(0)("StoreID"))
                                   ' A store id of 0 leaves the name empty, and the combo then
                                   ' shows a dash.
                                   If _storeId > 0 Then
                                       storeDisplay = Convert.ToString(SilaOrderWorkflowSql.Scalar(connection, Nothing, "SELECT ISNULL(StoreName,N'') FROM dbo.TblStore WHERE StoreID=@s", "@s", _storeId), CultureInfo.InvariantCulture).Trim()
                                   End If
                                   ' Books allowed to this user and branch for type 16, the same
                                   ' number later used to open the created document.
                                   Dim books As List(Of VelratoOrderTargetBook) = VelratoOrderDocumentFactory.TargetBooks(connection, Nothing, 16, Actor, Nothing, branchCondition)
                                   ' A configured production book reduces the list to that one
                                   ' book and fixes it. If it is not among the allowed books,
                                   ' _targetBook becomes Nothing, and the status line then asks
                                   ' the user to set up a book.
                                   If settings.ProductionSheet > 0 Then
                                       _targetBook = books.FirstOrDefault(Function(book) book.SheetID = settings.ProductionSheet)
                                       If _targetBook IsNot Nothing Then
                                           _books = New List(Of VelratoOrderTargetBook) From {_targetBook}
                                           _bookFixed = True
                                       End If
                                   Else
                                       ' Without a configured book every allowed book is offered,
                                       ' and the first one is the default.
                                       _books = books
                                       _targetBook = books.FirstOrDefault()
                                   End If
                               End Using
                           End Sub)

            ' The form may have been closed while the task ran, so no control is touched then.
            If IsDisposed Then Return
            HeaderLabel.Text = "تسجيل إنتاج - أمر بيع رقم " & documentNo
            Text = "التصنيع | تسجيل إنتاج - أمر بيع رقم " & documentNo
            CustomerValue.Text = If(customerName = String.Empty, "—", customerName)
            WorkOrderValue.Text = If(workOrderDisplay = String.Empty, "يُنشأ مع أول استلام", workOrderDisplay)
            StoreName.Properties.Items.Clear()
            StoreName.Properties.Items.Add(If(storeDisplay = String.Empty, "—", storeDisplay))
            StoreName.SelectedIndex = 0
            BookName.Properties.Items.Clear()
            For Each book As VelratoOrderTargetBook In _books
                BookName.Properties.Items.Add(book.SheetName)
            Next
            If _targetBook IsNot Nothing Then
                BookName.SelectedIndex = Math.Max(0, _books.IndexOf(_targetBook))
            End If
            ' Book choice stays off when settings fix the book or only one book exists;
            ' BookName_ButtonClick checks the same rule.
            BookName.Enabled = Not _bookFixed AndAlso _books.Count > 1
            'الإنتاج أكثر من المطلوب يحتاج صلاحية تجاوز الكمية المطلوبة.
            Dim overdeliverKey As String = SilaOrderWorkflowHost.PermissionKey(17, "overdeliver")
            Dim overdeliverKeyReceipt As String = SilaOrderWorkflowHost.PermissionKey(16, "overdeliver")
            _mayOverdeliver = (overdeliverKey <> String.Empty AndAlso SilaOrderWorkflowHost.CanExecute(overdeliverKey)) OrElse
                              (overdeliverKeyReceipt <> String.Empty AndAlso SilaOrderWorkflowHost.CanExecute(overdeliverKeyReceipt))

            ' LineID and UnitFactor go with each row so BtnCreate can map an edited quantity back
            ' to its order line and scale it.
            Dim table As New DataTable With {.Locale = CultureInfo.InvariantCulture}
            table.Columns.Add("LineID", GetType(Long))
            table.Columns.Add("UnitFactor", GetType(Decimal))
            table.Columns.Add("ItemName", GetType(String))
            table.Columns.Add("UnitName", GetType(String))
            table.Columns.Add("OrderedQty", GetType(Decimal))
            table.Columns.Add("ProducedQty", GetType(Decimal))
            table.Columns.Add("RemainingQty", GetType(Decimal))
            table.Columns.Add("ThisQty", GetType(Decimal))
            For Each line In _lines
                Dim unitName As String = String.Empty
                unitNameById.TryGetValue(line.UnitID, unitName)
                ' All quantities are shown in the line's own unit through InLineUnit, and ThisQty
                ' starts at the full remaining quantity, so by default the whole outstanding
                ' amount is received.
                table.Rows.Add(line.LineID, line.UnitFactor, line.ItemName.Trim(), unitName, line.InLineUnit(line.Ordered), line.InLineUnit(line.ProducedAll), line.InLineUnit(line.RemainingToProduce), line.InLineUnit(line.RemainingToProduce))
            Next
            ProduceGrid.DataSource = table
            ' Create is enabled only in the last branch, when rows exist and a target book was
            ' found.
            If table.Rows.Count = 0 Then
                StatusLabel.Text = "لا توجد أصناف إنتاج متبقية في هذا الأمر."
            ElseIf _targetBook Is Nothing Then
                StatusLabel.Text = "لا يوجد دفتر «إذن استلام» داخل دورة الأوامر؛ فعّله على الدفتر المناسب من شاشة «الدفـاتر المالية» أو حدّد «دفتر استلام الإنتاج» من «إعدادات النظام»."
            Else
                StatusLabel.Text = "بعد الإنشاء يعتمد أمين المخزن الإذن فيدخل الإنتاج المخزن وتُحدَّث حالة أمر العمل."
                BtnCreate.Enabled = True
            End If
        Catch ex As Exception
            ' On a load error the message goes to the status line and create stays disabled.
            StatusLabel.Text = "تعذر تحميل بيانات الأمر: " & ex.Message
        Finally
            ' Cleared in Finally so a failed load does not block later loads.
            _loading = False
        End Try
    End Sub
    Private Async Sub BtnCreate_Click(sender As Object, e As EventArgs) Handles BtnCreate.Click
        ' Ignored while loading or when no book is available.
        If _loading OrElse _targetBook Is Nothing Then Return

        ' Ends any open cell edit and saves the current row, so a value still being typed reaches
        ' the DataTable.
        ProduceView.CloseEditor()
        ProduceView.UpdateCurrentRow()
        Dim values = TryCast(ProduceGrid.DataSource, DataTable)
        If values Is Nothing OrElse values.Rows.Count = 0 Then Return

        Dim quantities As New Dictionary(Of Long, Decimal)
        For Each row As DataRow In values.Rows
            ' Rounded to 3 decimals, the same precision the "0.###" format shows.
            Dim thisQty = Decimal.Round(SilaOrderWorkflowSql.ToDec(row("ThisQty")), 3)
            If thisQty < 0D Then
                DevExpress.XtraEditors.XtraMessageBox.Show(Me, "كمية الاستلام لا تكون سالبة.", "تسجيل إنتاج", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            Dim remainingQty = Decimal.Round(SilaOrderWorkflowSql.ToDec(row("RemainingQty")), 3)
            ' Compared in the line's unit. For example, with 4.5 remaining, typing 5 is refused
            ' unless the user may overdeliver, and one refused row stops the whole create.
            If thisQty > remainingQty AndAlso Not _mayOverdeliver Then
                DevExpress.XtraEditors.XtraMessageBox.Show(Me, "الكمية أكبر من المتبقي للتصنيع («" & Convert.ToString(row("ItemName"), CultureInfo.InvariantCulture).Trim() & "» : " & remainingQty.ToString("0.###", CultureInfo.InvariantCulture) & ")؛ تجاوزه يحتاج صلاحية «تجاوز الكمية المطلوبة».", "تسجيل إنتاج", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            ' Rows with 0 are left out of the request, so a line can be skipped by clearing its
            ' quantity.
            If thisQty > 0D Then
                Dim unitFactor = SilaOrderWorkflowSql.ToDec(row("UnitFactor"))
                ' A factor of zero or less counts as 1, so the typed quantity is sent unchanged.
                If unitFactor <= 0D Then unitFactor = 1D
                ' Stores the line's quantity scaled by its unit factor, keyed by LineID; for
                ' example 2.5 with factor 12 gives 30.
                quantities(SilaOrderWorkflowSql.ToLong(row("LineID"))) = Decimal.Round(thisQty * unitFactor, 3)
            End If
        Next

        ' Every row was 0, so there is nothing to create.
        If quantities.Count = 0 Then
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, "أدخل كمية لصنف واحد على الأقل في عمود «هذا الاستلام».", "تسجيل إنتاج", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim connectionString As String = OBJ.SQLconn.ConnectionString
        ' EstelamType comes from the editor's index, with -1 (no choice) turned into 0 before
        ' CByte.
        Dim request As New VelratoOrderCreateRequest() With {
            .SourceDocType = _sheetId,
            .SourceFatoraID = _fatoraId,
            .Kind = SilaDocumentLinkKind.Produce,
            .TargetSheetID = _targetBook.SheetID,
            .EstelamType = CByte(Math.Max(0, EstelamTypeEditor.SelectedIndex)),
            .StoreID = _storeId
        }
        request.LineQuantities = quantities

        Dim result As VelratoOrderCreateResult = Nothing
        ' Create is disabled while the work runs so a second click cannot send the request twice.
        Me.UseWaitCursor = True
        BtnCreate.Enabled = False
        Try
            result = Await Task.Run(Function()
                                        Using connection As New SqlConnection(connectionString)
                                            connection.Open()
                                            ' Everything the factory writes shares this
                                            ' transaction; it commits only when Created is true
                                            ' and rolls back otherwise.
                                            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                                                Dim createResult = VelratoOrderDocumentFactory.CreateFromSource(connection, transaction, request, Actor, Nothing)
                                                If createResult.Created Then
                                                    transaction.Commit()
                                                Else
                                                    transaction.Rollback()
                                                End If
                                                Return createResult
                                            End Using
                                        End Using
                                    End Function)
        Catch ex As Exception
            ' On an exception the details window opens and the handler stops; the Finally block
            ' still runs first.
            FrmVelratoErrorDetails.ShowFailure("تعذر إنشاء استلام الإنتاج؛ لم يُحفظ شيء.", ex, "FrmOrderProduce.BtnCreate", Me, "", "")
            Return
        Finally
            ' Always restores the cursor and re-enables create, whether the call succeeded or
            ' failed.
            Me.UseWaitCursor = False
            BtnCreate.Enabled = True
        End Try

        ' The factory can decline without an exception; its message explains why and nothing was
        ' committed.
        If Not result.Created Then
            DevExpress.XtraEditors.XtraMessageBox.Show(Me, result.Message, "تسجيل إنتاج", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        ' Uses the new document's id when it has no document number.
        Dim docNo As String = If(result.DocumentNo = String.Empty, result.TargetFatoraID.ToString(CultureInfo.InvariantCulture), result.DocumentNo)
        If DevExpress.XtraEditors.XtraMessageBox.Show(Me, "أُنشئ إذن استلام الإنتاج رقم " & docNo & " بانتظار اعتماد أمين المخزن." & Environment.NewLine & "هل تريد فتحه الآن؟", "تسجيل إنتاج", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            ' Opens the new receipt with type 16 and the chosen book's name.
            FrmFatora.OpenOrderWorkflowDocument(Me, 16, _targetBook.SheetName, result.TargetSheetID, result.TargetFatoraID)
        End If
        ' Reloads the order so the grid, store and book defaults are rebuilt after the new
        ' receipt.
        ShowProduce()
    End Sub

    Private Shared Function LoadSvg(resources As System.ComponentModel.ComponentResourceManager, key As String) As DevExpress.Utils.Svg.SvgImage
        ' The resource holds SVG markup as a string; it is turned into UTF-8 bytes and read
        ' through a memory stream.
        Return DevExpress.Utils.Svg.SvgImage.FromStream(New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    ''' <summary>
    ''' Caption labels fill their cell and align to the far side; value labels below align to the
    ''' near side and end long text with an ellipsis.
    ''' </summary>
    Private Shared Sub ConfigureCaption(label As LabelControl, name As String, caption As String)
        label.Name = name
        label.Text = caption
        label.AutoSizeMode = LabelAutoSizeMode.None
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.Options.UseTextOptions = True
    End Sub

    Private Shared Sub ConfigureValue(label As LabelControl, name As String, value As String)
        label.Name = name
        label.Text = value
        label.AutoSizeMode = LabelAutoSizeMode.None
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        label.Appearance.Options.UseTextOptions = True
    End Sub

    ''' <summary>
    ''' Undocked and anchored left and right, so the editor stretches across its cell while keeping
    ''' its natural height.
    ''' </summary>
    Private Shared Sub ConfigureScopeEditor(editor As DevExpress.XtraEditors.BaseEdit)
        editor.Dock = System.Windows.Forms.DockStyle.None
        editor.Anchor = System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        editor.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        editor.Properties.AutoHeight = True
        editor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        editor.Properties.Appearance.Options.UseTextOptions = True
    End Sub

    ''' <summary>
    ''' The editable flag sets both AllowEdit and AllowFocus, so read-only columns cannot take the
    ''' cursor; headers and cells are centred.
    ''' </summary>
    Private Shared Sub ConfigureColumn(column As DevExpress.XtraGrid.Columns.GridColumn, name As String, field As String, caption As String, index As Integer, width As Integer, minWidth As Integer, editable As Boolean)
        column.Name = name
        column.FieldName = field
        column.Caption = caption
        column.Visible = True
        column.VisibleIndex = index
        column.Width = width
        column.MinWidth = minWidth
        column.OptionsColumn.AllowEdit = editable
        column.OptionsColumn.AllowFocus = editable
        column.AppearanceHeader.Options.UseTextOptions = True
        column.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        column.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        column.AppearanceCell.Options.UseTextOptions = True
        column.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        column.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
    End Sub

    ''' <summary>
    ''' Buttons share a height of 41, a light paint style and a 20×20 SVG icon loaded through
    ''' LoadSvg and placed middle-right.
    ''' </summary>
    Private Shared Sub ConfigureCommand(button As SimpleButton, name As String, caption As String, hint As String, iconKey As String, resources As System.ComponentModel.ComponentResourceManager, width As Integer)
        button.Name = name
        button.AccessibleName = caption
        button.Text = caption
        button.ToolTip = hint
        button.Size = New System.Drawing.Size(width, 41)
        button.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        button.Appearance.Options.UseFont = True
        button.ImageOptions.SvgImage = LoadSvg(resources, iconKey)
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(20, 20)
        button.ImageOptions.Location = ImageLocation.MiddleRight
    End Sub
End Class
