' Loads one sales order's header, its work order and its unpriced lines on a background thread,
' then shows the lines in a grid where only the price is entered. The Load handler checks
' permission first, and ShowPricing runs only when permission is granted. BtnSave is enabled only
' after a load that produced rows. Saving validates every row, builds a LineID-to-price map and
' sends it, inside one transaction, to either the branch outbox or the pricing service. The
' transaction is committed only when the returned outcome reports Done, and only then are Priced
' and DialogResult OK set.
Imports System.Data
Imports System.Drawing
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraEditors

''' <summary>
''' Prices the unpriced lines of a sales order before its invoice is created.
''' Saving revalues the order lines, the production receipts and their entries
''' in one transaction.
''' </summary>
Public Class FrmOrderPricing
    Private ReadOnly _sheetId As Long
    Private ReadOnly _fatoraId As Long
    ''' <summary>
    ''' Filled by the background task in ShowPricing and cleared before each refill. The grid rows
    ''' are built from it once the task returns to the UI thread.
    ''' </summary>
    Private ReadOnly _lines As New List(Of VelratoOrderLineProgress)()
    ''' <summary>
    ''' Re-entrancy guard: stops a second load from starting while one is running, and stops saving
    ''' during a load.
    ''' </summary>
    Private _loading As Boolean
    Private _permissionDenied As Boolean
    Private _priced As Boolean

    ''' <summary>True when the order was priced and the invoice can be created.</summary>
    Public ReadOnly Property Priced() As Boolean
        Get
            Return _priced
        End Get
    End Property

    ''' <summary>
    ''' Only stores the order keys. Nothing is read from the database until the Load event fires.
    ''' </summary>
    Public Sub New(ByVal sheetId As Long, ByVal fatoraId As Long)
        InitializeComponent()
        _sheetId = sheetId
        _fatoraId = fatoraId
    End Sub

    ''' <summary>
    ''' The acting user id is converted through OBJ.ToDec and truncated to Long. It is read inside
    ''' the save task and passed to whichever pricing call runs.
    ''' </summary>
    Private Shared ReadOnly Property Actor() As Long
        Get
            Return CLng(OBJ.ToDec(User, Nothing))
        End Get
    End Property

#Region "Layout helpers"
    ''' <summary>
    ''' The resource entry holds SVG markup as text, so it is encoded as UTF-8 bytes and parsed from
    ''' a memory stream. A missing key makes GetString return Nothing, and GetBytes then throws.
    ''' </summary>
    Private Shared Function LoadSvg(ByVal resources As System.ComponentModel.ComponentResourceManager, _
                                    ByVal key As String) As DevExpress.Utils.Svg.SvgImage
        Return DevExpress.Utils.Svg.SvgImage.FromStream( _
            New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(resources.GetString(key))))
    End Function

    ''' <summary>
    ''' Caption labels fill their layout cell and align Far, while ConfigureValue aligns Near and
    ''' trims long text with an ellipsis, so each caption and value pair meets in the middle.
    ''' </summary>
    Private Shared Sub ConfigureCaption(ByVal label As DevExpress.XtraEditors.LabelControl, _
                                        ByVal name As String, ByVal caption As String)
        label.Name = name
        label.Text = caption
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.Options.UseTextOptions = True
    End Sub

    Private Shared Sub ConfigureValue(ByVal label As DevExpress.XtraEditors.LabelControl, _
                                      ByVal name As String, ByVal value As String)
        label.Name = name
        label.Text = value
        label.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        label.Dock = System.Windows.Forms.DockStyle.Fill
        label.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        label.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        label.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        label.Appearance.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisCharacter
        label.Appearance.Options.UseTextOptions = True
    End Sub

    ''' <summary>
    ''' AllowEdit and AllowFocus are set together, so read-only columns cannot be reached by
    ''' keyboard navigation either. Headers and cells are both centered.
    ''' </summary>
    Private Shared Sub ConfigureColumn(ByVal column As DevExpress.XtraGrid.Columns.GridColumn, _
                                       ByVal name As String, ByVal field As String, _
                                       ByVal caption As String, ByVal index As Integer, _
                                       ByVal width As Integer, ByVal minWidth As Integer, _
                                       ByVal editable As Boolean)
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
    ''' Every command button gets a fixed height of 41 and a 20×20 SVG icon placed to the right of
    ''' its caption.
    ''' </summary>
    Private Shared Sub ConfigureCommand(ByVal button As DevExpress.XtraEditors.SimpleButton, _
                                        ByVal name As String, ByVal caption As String, _
                                        ByVal hint As String, ByVal iconKey As String, _
                                        ByVal resources As System.ComponentModel.ComponentResourceManager, _
                                        ByVal width As Integer)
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
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
    End Sub
#End Region

#Region "Loading"
    Private Sub FrmOrderPricing_Load(ByVal sender As Object, ByVal e As EventArgs) _
        Handles Me.Load
        ' An empty permission key counts as a denial. OrElse then skips CanExecute, because there
        ' is nothing to check.
        Dim permission As String = SilaOrderWorkflowHost.PermissionKey(17, "price")
        _permissionDenied = (permission = String.Empty) OrElse _
                            Not SilaOrderWorkflowHost.CanExecute(permission)
        ' When permission is denied, ShowPricing never runs and the grid keeps no DataSource, so
        ' the empty-grid watermark below is not drawn either.
        If _permissionDenied Then
            StatusLabel.Text = "عذرًا... ليست لديك صلاحية «تسعير أمر البيع»." & _
                               " يمنحها المدير من شاشة «الصلاحيات» ضمن «أمر البيع»."
            BtnSave.Enabled = False
            Return
        End If
        ShowPricing()
    End Sub

    Private Async Sub ShowPricing()
        ' A second call made while a load is in progress is ignored rather than queued.
        If _loading Then
            Return
        End If
        _loading = True
        ' Save stays disabled from here until a successful load with rows enables it again. A
        ' failed load leaves it disabled.
        BtnSave.Enabled = False
        StatusLabel.Text = "جاري التحميل..."
        ' The connection string is read on the UI thread. The worker opens its own connection from
        ' it and does not use OBJ.SQLconn directly.
        Dim connectionString As String = OBJ.SQLconn.ConnectionString
        Try
            Dim garmetraAmal As String = String.Empty
            Dim customer As String = String.Empty
            Dim workOrder As String = String.Empty
            Dim unitNames As New Dictionary(Of Long, String)()
            ' The worker writes its results into the captured locals and into _lines. The UI
            ' thread reads them only after the Await completes.
            Await Task.Run(Sub()
                               Using connection As New SqlClient.SqlConnection(connectionString)
                                   connection.Open()
                                   Dim header As DataTable = SilaOrderWorkflowSql.Query(connection, Nothing, _
                                       "SELECT TOP(1) ISNULL(CONVERT(nvarchar(50),f.DocumentNo),N'') AS DocumentNo," & _
                                       "ISNULL(tr.TreeName,N'') AS PartyName " & _
                                       "FROM dbo.TblFatora f LEFT JOIN dbo.TblTree tr ON tr.TreeID=f.TreeID " & _
                                       "WHERE f.DocumentType=@d AND f.FatoraID=@f AND ISNULL(f.Del,0)<>1", _
                                       "@d", _sheetId, "@f", _fatoraId)
                                   ' The Return statements inside this lambda leave only the
                                   ' lambda, so the label and grid updates below still run. When
                                   ' no live header row matches, _lines keeps its earlier
                                   ' contents, which are empty on the first load.
                                   If header.Rows.Count = 0 Then
                                       Return
                                   End If
                                   garmetraAmal = Convert.ToString(header.Rows(0)("DocumentNo"), _
                                                              System.Globalization.CultureInfo.InvariantCulture).Trim()
                                   customer = Convert.ToString(header.Rows(0)("PartyName"), _
                                                               System.Globalization.CultureInfo.InvariantCulture).Trim()
                                   ' A blank document number falls back to the FatoraID. For
                                   ' example, FatoraID 482 is shown as "482".
                                   If garmetraAmal = String.Empty Then
                                       garmetraAmal = _fatoraId.ToString(System.Globalization.CultureInfo.InvariantCulture)
                                   End If

                                   Dim workOrderId As Long = _
                                       SilaOrderWorkOrderService.FindForOrder(connection, Nothing, _sheetId, _fatoraId)
                                   ' A result of zero or less means the order has no work order,
                                   ' and the label later shows a dash.
                                   If workOrderId > 0 Then
                                       workOrder = Convert.ToString(SilaOrderWorkflowSql.Scalar(connection, Nothing, _
                                           "SELECT ISNULL(GarmetraAmalName,N'') FROM dbo.TblGarmetraAmal WHERE GarmetraAmalID=@id", _
                                           "@id", workOrderId), System.Globalization.CultureInfo.InvariantCulture).Trim()
                                   End If

                                   _lines.Clear()
                                   _lines.AddRange(VelratoOrderPricingService.UnpricedLines( _
                                       connection, Nothing, _sheetId, _fatoraId))
                                   ' Unit ids are formatted invariantly and de-duplicated. For
                                   ' example, lines with units 3, 3 and 7 give "3,7" for the IN
                                   ' list.
                                   Dim unitIds As String = String.Join(",", _
                                       _lines.Select(Function(line As VelratoOrderLineProgress) line.UnitID.ToString( _
                                                         System.Globalization.CultureInfo.InvariantCulture)).Distinct().ToArray())
                                   ' With no lines the units query is skipped, because an empty IN
                                   ' () list is not valid T-SQL.
                                   If unitIds = String.Empty Then
                                       Return
                                   End If
                                   Dim units As DataTable = SilaOrderWorkflowSql.Query(connection, Nothing, _
                                       "SELECT UnitID,ISNULL(UnitName,N'') AS UnitName FROM dbo.TblUnity " & _
                                       "WHERE UnitID IN (" & unitIds & ")")
                                   ' A unit id that has no row in TblUnity gets no entry here.
                                   ' TryGetValue below then leaves its unit name empty.
                                   For Each row As DataRow In units.Rows
                                       unitNames(SilaOrderWorkflowSql.ToLong(row("UnitID"))) = _
                                           Convert.ToString(row("UnitName"), _
                                           System.Globalization.CultureInfo.InvariantCulture).Trim()
                                   Next
                               End Using
                           End Sub)
            ' The form may have been closed while the task ran, so controls are not touched after
            ' disposal.
            If IsDisposed Then
                Return
            End If
            HeaderLabel.Text = "تسعير أمر البيع رقم " & garmetraAmal
            Text = "المبيعات | تسعير أمر البيع رقم " & garmetraAmal
            CustomerValue.Text = If(customer = String.Empty, "—", customer)
            WorkOrderValue.Text = If(workOrder = String.Empty, "—", workOrder)

            '''' The remaining (unbilled) quantities are shown in the line's own unit.
            Dim table As New DataTable()
            ' Invariant locale keeps the decimal columns independent of the machine culture.
            table.Locale = System.Globalization.CultureInfo.InvariantCulture
            table.Columns.Add("LineID", GetType(Long))
            table.Columns.Add("ItemName", GetType(String))
            table.Columns.Add("UnitName", GetType(String))
            table.Columns.Add("DeliveredQty", GetType(Decimal))
            table.Columns.Add("ProducedQty", GetType(Decimal))
            table.Columns.Add("Price", GetType(Decimal))
            table.Columns.Add("Total", GetType(Decimal))
            ' Both quantities are converted to the line's unit by InLineUnit.
            For Each line As VelratoOrderLineProgress In _lines
                Dim unitName As String = String.Empty
                unitNames.TryGetValue(line.UnitID, unitName)
                ' The first quantity is what was fulfilled minus what was billed, clamped at zero.
                ' For example, FulfilledAll 10 and BilledAll 4 give 6, and BilledAll 12 gives 0.
                ' Price and Total start at 0, so every row must be edited before the save check
                ' passes.
                table.Rows.Add(line.LineID, line.ItemName.Trim(), unitName, _
                               line.InLineUnit(Math.Max(0D, line.FulfilledAll - line.BilledAll)), _
                               line.InLineUnit(line.ProducedAll), _
                               0D, 0D)
            Next
            PricingGrid.DataSource = table
            If table.Rows.Count = 0 Then
                StatusLabel.Text = "لا توجد أصناف غير مسعَّرة تحتاج سعرًا في هذا الأمر."
            Else
                StatusLabel.Text = "سيُعدَّل سعر الأمر وقيمة استلامات الإنتاج وقيودها، ثم تُنشأ الفاتورة."
                BtnSave.Enabled = True
            End If
        Catch ex As Exception
            ' On failure the status shows the exception message and save stays disabled.
            StatusLabel.Text = "تعذر تحميل بيانات الأمر: " & ex.Message
        Finally
            ' The guard is cleared on every path, so a later ShowPricing call can still load.
            _loading = False
        End Try
    End Sub
#End Region

#Region "Pricing"
    Private Sub PricingView_CellValueChanged(ByVal sender As Object, _
                                             ByVal e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) _
        Handles PricingView.CellValueChanged
        '''' The line total is recalculated the moment the price changes.
        If e.Column Is colPrice Then
            Dim row As DataRow = PricingView.GetDataRow(e.RowHandle)
            If row IsNot Nothing Then
                ' Total is price times DeliveredQty rounded to 3 places with Decimal.Round's
                ' midpoint-to-even rule. For example, 1.2346 × 3 = 3.7038 gives 3.704. Save reads
                ' only Price, so Total is for display.
                row("Total") = Decimal.Round( _
                    SilaOrderWorkflowSql.ToDec(row("Price")) * _
                    SilaOrderWorkflowSql.ToDec(row("DeliveredQty")), 3)
            End If
        End If
    End Sub

    Private Sub PricingView_CustomDrawEmptyForeground(ByVal sender As Object, _
                                                      ByVal e As DevExpress.XtraGrid.Views.Base.CustomDrawEventArgs) _
        Handles PricingView.CustomDrawEmptyForeground
        '''' Center the empty-grid prompt as a watermark — never a grid row.
        If PricingView.RowCount > 0 OrElse PricingGrid.DataSource Is Nothing Then
            Return
        End If
        Dim area As Rectangle = e.Bounds
        ' Bounds can arrive empty, and the grid's client rectangle is then used instead.
        If area.Width <= 0 OrElse area.Height <= 0 Then
            area = PricingGrid.ClientRectangle
        End If
        ' Right-to-left formatting is needed for the Arabic prompt. The font, brush and format are
        ' created and disposed on each paint.
        Using font As New Font("Segoe UI", 12.0!, FontStyle.Regular), _
              brush As New SolidBrush(VelratoWorkspaceThemeHelper.GetMutedTextColor(VelratoWorkspaceThemeHelper.WindowColor)), _
              format As New StringFormat(StringFormatFlags.DirectionRightToLeft)
            format.Alignment = StringAlignment.Center
            format.LineAlignment = StringAlignment.Center
            e.Graphics.DrawString("لا توجد أصناف غير مسعَّرة تحتاج سعرًا في هذا الأمر.", font, brush, New RectangleF(area.Left, area.Top, area.Width, area.Height), format)
        End Using
        ' Handled suppresses the grid's default empty-view painting.
        e.Handled = True
    End Sub
#End Region

#Region "Save"
    Private Async Sub BtnSave_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles BtnSave.Click
        If _loading OrElse _permissionDenied Then
            Return
        End If
        ' An open cell editor must be closed and its row committed first. Otherwise a price still
        ' being typed would not reach the DataRow and would read as 0.
        PricingView.CloseEditor()
        PricingView.UpdateCurrentRow()
        Dim table As DataTable = TryCast(PricingGrid.DataSource, DataTable)
        If table Is Nothing OrElse table.Rows.Count = 0 Then
            Return
        End If

        '''' Validate every price before applying anything.
        Dim prices As New Dictionary(Of Long, Decimal)()
        For Each row As DataRow In table.Rows
            ' Prices are rounded to 6 places before the check. For example, 0.0000004 rounds to 0
            ' and is rejected. The first non-positive row stops the save with a message, before
            ' any database work starts.
            Dim price As Decimal = Decimal.Round( _
                SilaOrderWorkflowSql.ToDec(row("Price")), 6)
            If price <= 0D Then
                XtraMessageBox.Show(Me, "أدخل سعرًا أكبر من صفر للصنف «" & _
                    Convert.ToString(row("ItemName"), _
                    System.Globalization.CultureInfo.InvariantCulture).Trim() & "».", _
                    "تسعير أمر البيع", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return
            End If
            ' The map is keyed by LineID. A repeated LineID keeps the last price read.
            prices(SilaOrderWorkflowSql.ToLong(row("LineID"))) = price
        Next

        Dim connectionString As String = OBJ.SQLconn.ConnectionString
        ' Branch mode is read on the UI thread and captured by the task, like the connection
        ' string.
        Dim isBranch As Boolean = SilaBranchMode.IsBranchDatabase
        Dim result As VelratoOrderPricingResult = Nothing
        Try
            UseWaitCursor = True
            BtnSave.Enabled = False
            result = Await Task.Run(Function() As VelratoOrderPricingResult
                                        Using connection As New SqlClient.SqlConnection(connectionString)
                                            connection.Open()
                                            ' The branch and non-branch calls receive the same
                                            ' transaction. If either throws, the Using disposes
                                            ' the uncommitted transaction, which rolls it back.
                                            Using transaction As SqlClient.SqlTransaction = _
                                                connection.BeginTransaction(IsolationLevel.ReadCommitted)
                                                Dim outcome As VelratoOrderPricingResult = If(isBranch, _
                                                    SilaBranchOutbox.PriceOrderAtBranch( _
                                                        connection, transaction, _sheetId, _fatoraId, _
                                                        prices, Actor, Nothing), _
                                                    VelratoOrderPricingService.PriceOrder( _
                                                        connection, transaction, _sheetId, _fatoraId, _
                                                        prices, Actor, Nothing))
                                                ' A result that is not Done is rolled back here but
                                                ' still returned, so its message can be shown on the
                                                ' UI thread.
                                                If outcome.Done Then
                                                    transaction.Commit()
                                                Else
                                                    transaction.Rollback()
                                                End If
                                                Return outcome
                                            End Using
                                        End Using
                                    End Function)
        Catch ex As Exception
            ' The Return skips the result checks, and Finally still restores the cursor and the
            ' button first.
            FrmVelratoErrorDetails.ShowFailure("تعذر حفظ الأسعار؛ لم يُحفظ شيء.", _
                                            ex, "FrmOrderPricing.BtnSave", Me, "", "")
            Return
        Finally
            ' Save is re-enabled on every path, so the user can correct prices and try again.
            UseWaitCursor = False
            BtnSave.Enabled = True
        End Try
        ' When the save is not Done the form stays open. A Warning icon marks a missing
        ' permission, and an Information icon marks any other refusal.
        If Not result.Done Then
            XtraMessageBox.Show(Me, result.Message, "تسعير أمر البيع", MessageBoxButtons.OK, _
                                If(result.NeedsPermission, MessageBoxIcon.Warning, MessageBoxIcon.Information))
            Return
        End If
        ' Priced becomes true only on this path. Closing any other way leaves it false.
        _priced = True
        DialogResult = DialogResult.OK
        Close()
    End Sub
#End Region

    Private Sub BtnClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnClose.Click
        Close()
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' Escape is consumed here, before focused controls receive it, and it closes the form
        ' without saving.
        If keyData = Keys.Escape Then
            Close()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function
End Class
