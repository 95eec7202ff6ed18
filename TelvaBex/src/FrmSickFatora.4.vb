' Adds an inline add-a-service lookup to the invoice form, prints lab specimen labels for an
' invoice, and opens the archive of the focused service line. LoadQuickServices builds the
' clinic's service table, and InitializeQuickServiceSearch binds the lookup to it through
' DisplayName and ItemID. Typing is filtered by QuickServicePopupFilter. A normal popup close or
' Enter reaches AddQuickServiceFromEditor, which passes the chosen ItemID to AddQuickService.
' AddQuickService hands the id to btn_search_khedma_Click through quickServiceItemId and then
' clears the lookup while quickServiceBinding is True, so the handlers ignore that programmatic
' change. PrintLaboratoryLabelsForInvoice and BtnServiceArchive_Click each reload the stored
' service order before acting on it.
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository


Partial Public Class FrmSickFatora
    Inherits DevExpress.XtraEditors.XtraForm

    ' Whether dbo.TblItem has an ItemCode column, cached per connection string
    ' so the COL_LENGTH probe runs once for each connection string.

    ''' <summary>
    ''' Builds the clinic-scoped catalog the inline add-a-service lookup reads from.
    ''' Only <c>TblItem</c> services of the given clinic (<c>EiadaNo</c>) that are not
    ''' deleted are returned, ordered by <c>ExamNo</c>, <c>ItemName</c> and <c>ItemID</c>.
    ''' Labs resolve their display name through the lab display policy; other services
    ''' show <c>ItemName</c>, or <c>ItemSecondName</c> when the name is blank.
    ''' </summary>
    Friend Shared Function LoadQuickServices(clinic As Long, Optional isLab As Boolean = True) As DataTable
        ' The table is filled straight from the query, and three computed text columns are
        ' appended after the connection closes.
        Dim dt As New DataTable("QuickServices")
        ' A separate connection is opened from OBJ.SQLconn's connection string and disposed when
        ' this block ends.
        Using cn As New SqlConnection(OBJ.SQLconn.ConnectionString)
            cn.Open()
            ' The cache key is the connection string, with Nothing mapped to an empty string.
            Dim cnStr = If(OBJ.SQLconn.ConnectionString, "")
            Dim hasItemCode As Boolean
            ' On a cache miss, COL_LENGTH gives NULL when the column does not exist and the CASE
            ' turns that into 0 or 1. The stored result lets later calls with the same connection
            ' string skip the probe.
            If Not QuickServiceHasCodeCache.TryGetValue(cnStr, hasItemCode) Then
                Using chk As New SqlCommand("SELECT CASE WHEN COL_LENGTH('dbo.TblItem','ItemCode') IS NULL THEN 0 ELSE 1 END", cn)
                    hasItemCode = Convert.ToInt32(chk.ExecuteScalar(), System.Globalization.CultureInfo.InvariantCulture) = 1
                End Using
                QuickServiceHasCodeCache(cnStr) = hasItemCode
            End If
            ' ItemCode is asked for only when the column actually exists - otherwise a
            ' database without the code column would fail this query outright.
            Const sql As String =
                "SELECT ItemID,ExamNo,ItemName,ISNULL(ItemSecondName,N'') ItemSecondName," &
                "{0} ItemCode " &
                "FROM dbo.TblItem WHERE EiadaNo=@clinic AND ISNULL(Del,0)<>1 " &
                "ORDER BY ExamNo,ItemName,ItemID"
            ' Only one of two fixed fragments fills {0}, so the result always has a string
            ' ItemCode column, which is blank when the column is absent. The clinic value goes in
            ' as a parameter, never as text.
            Using cmd As New SqlCommand(String.Format(sql, If(hasItemCode, "ISNULL(ItemCode,N'')", "N''")), cn)
                cmd.Parameters.Add("@clinic", SqlDbType.BigInt).Value = clinic
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
            End Using
        End Using
        ' These columns exist only in memory and are filled per row below.
        dt.Columns.Add("DisplayName", GetType(String))
        dt.Columns.Add("OtherName", GetType(String))
        dt.Columns.Add("SearchText", GetType(String))
        For Each row As DataRow In dt.Rows
            ' ItemSecondName already arrives as N'' instead of NULL from the SQL, and
            ' Convert.ToString turns a DBNull ItemName into an empty string, so both values are
            ' safe to Trim.
            Dim ar = Convert.ToString(row("ItemName"), Globalization.CultureInfo.CurrentCulture).Trim()
            Dim en = Convert.ToString(row("ItemSecondName"), Globalization.CultureInfo.CurrentCulture).Trim()
            ' Lab lists delegate the choice to MedicalServiceDisplayPolicy. Other lists prefer
            ' ItemName and fall back to ItemSecondName, so ItemName "" with ItemSecondName "CBC"
            ' gives "CBC".
            Dim primary = If(isLab,
                MedicalServiceDisplayPolicy.ResolveDisplayName(ar, en, "lab", 1, False),
                If(ar.Length > 0, ar, en))
            row("DisplayName") = primary
            ' OtherName is whichever name the display did not use. With ItemName "" and
            ' ItemSecondName "CBC" the primary is "CBC", which differs from "", so OtherName is
            ' "".
            row("OtherName") = If(String.Equals(primary, ar, StringComparison.CurrentCulture), en, ar)
            ' SearchText combines both names, the code and ExamNo for each row.
            row("SearchText") = MedicalServiceSearchText.Build(ar, en, row("ItemCode"), row("ExamNo"))
        Next
        ' Marks the computed values as unchanged, so the returned table carries no pending row
        ' modifications.
        dt.AcceptChanges()
        Return dt
    End Function

    ''' <summary>
    ''' Delegates to the shared quick-entry criteria (VelratoQuickEntry.PopupCriteria).
    ''' </summary>
    Friend Shared Function QuickServiceCriteria(search As String) As CriteriaOperator
        Return VelratoQuickEntry.PopupCriteria(search)
    End Function

    ''' <summary>
    ''' Blank search text leaves the editor's own filtering in place. Only non-blank text is routed
    ''' through the shared criteria.
    ''' </summary>
    Private Sub QuickServicePopupFilter(sender As Object, e As DevExpress.XtraEditors.Controls.PopupFilterEventArgs) Handles QuickServiceLookup.PopupFilter
        If Not String.IsNullOrWhiteSpace(e.SearchText) Then
            ' Suppressing the built-in criteria makes the criteria from QuickServiceCriteria the
            ' only filter applied to the popup.
            e.SuppressSearchCriteria = True
            e.Criteria = QuickServiceCriteria(e.SearchText)
        End If
    End Sub

    ''' <summary>
    ''' quickServiceBinding is True while AddQuickService clears EditValue, so a close during that
    ''' reset cannot add a service again.
    ''' </summary>
    Private Sub QuickServiceClosed(sender As Object, e As DevExpress.XtraEditors.Controls.ClosedEventArgs) Handles QuickServiceLookup.Closed
        ' Only a normal close adds the service; other close modes are ignored.
        If quickServiceBinding OrElse
           e.CloseMode <> PopupCloseMode.Normal Then Return
        ' Deferring with BeginInvoke runs the add after this event handler has returned, letting
        ' the popup finish closing first.
        BeginInvoke(New Action(AddressOf AddQuickServiceFromEditor))
    End Sub

    ''' <summary>
    ''' Enter handling is delegated to VelratoQuickEntry.HandleSuggestEnter, with the add routine as
    ''' the first callback. The two trailing callbacks are identical: both open the services window
    ''' through btn_search_khedma_Click with 0L.
    ''' </summary>
    Private Sub QuickServiceKey(sender As Object, e As KeyEventArgs) Handles QuickServiceLookup.KeyDown
        VelratoQuickEntry.HandleSuggestEnter(QuickServiceLookup, e,
            AddressOf AddQuickServiceFromEditor,
            Sub() btn_search_khedma_Click(btn_search_khedma, EventArgs.Empty, 0L),
            Sub() btn_search_khedma_Click(btn_search_khedma, EventArgs.Empty, 0L))
    End Sub

    ''' <summary>
    ''' Focus goes to the lookup only when the panel is visible and enabled, and otherwise to the
    ''' services search button. BeginInvoke needs a window handle, so without one the lookup is
    ''' selected at once. The deferred path checks disposal and panel state again, because both can
    ''' change before it runs.
    ''' </summary>
    Friend Sub FocusServicesEntry()
        If QuickServicePanel IsNot Nothing AndAlso QuickServicePanel.Visible AndAlso QuickServicePanel.Enabled Then
            If IsHandleCreated Then
                BeginInvoke(New Action(Sub()
                                           If Not IsDisposed AndAlso QuickServicePanel.Visible AndAlso QuickServicePanel.Enabled Then SelectQuickLine()
                                       End Sub))
            Else
                SelectQuickLine()
            End If
        Else
            btn_search_khedma.Select()
        End If
    End Sub

    ''' <summary>
    ''' Any exception from moving focus is swallowed, so callers of this helper never see a focus
    ''' failure.
    ''' </summary>
    Private Sub SelectQuickLine()
        Try
            ActiveControl = QuickServiceLookup
            QuickServiceLookup.Focus()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' A disabled panel makes the click do nothing. After the services window call returns, focus
    ''' goes back to the lookup only if the panel is still usable.
    ''' </summary>
    Private Sub QuickServiceWindowClicked(sender As Object, e As EventArgs) Handles QuickServiceWindow.Click
        If QuickServicePanel.Enabled Then
            btn_search_khedma_Click(btn_search_khedma, EventArgs.Empty, 0L)
            If QuickServicePanel.Visible AndAlso QuickServicePanel.Enabled Then
                QuickServiceLookup.Focus()
            End If
        End If
    End Sub

    ''' <summary>Reads the selected row out of the inline lookup and adds it.</summary>
    Private Sub AddQuickServiceFromEditor()
        ' The add runs deferred through BeginInvoke, so it may arrive after the form is disposed
        ' or while EditValue is being reset. Both cases are ignored.
        If quickServiceBinding OrElse IsDisposed Then Return
        Dim value = QuickServiceLookup.EditValue
        If value Is Nothing OrElse Convert.IsDBNull(value) Then Return
        ' EditValue is the ItemID from the bound table. Zero or negative ids are dropped.
        Dim itemId = Convert.ToInt64(value, System.Globalization.CultureInfo.InvariantCulture)
        If itemId > 0 Then
            AddQuickService(itemId)
        End If
    End Sub

    ''' <summary>
    ''' Adds the chosen service through the services window and then clears and
    ''' refocuses the inline lookup for the next entry. A service the invoice
    ''' already carries is added again only after an explicit yes/no question.
    ''' </summary>
    Friend Sub AddQuickService(itemId As Long)
        Try
            ' Every exit, including these early returns and a "No" answer, still reaches the
            ' Finally block, which clears and refocuses the lookup.
            If itemId <= 0 OrElse Not QuickServicePanel.Enabled Then Return
            If QuickServiceAlreadyOnInvoice(itemId) Then
                ' The default button is Button2 (No), so a stray Enter does not add a duplicate
                ' line.
                Dim answer = XtraMessageBox.Show(Me,
                    "«" & QuickServiceName(itemId) & "» موجود في هذا الطلب. إضافته مرة أخرى؟",
                    "إضافة خدمة", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                If answer <> DialogResult.Yes Then Return
            End If
            ' The id reaches btn_search_khedma_Click through quickServiceItemId, not through its
            ' arguments. Finally resets it to 0, so a later plain window open does not see a stale
            ' id.
            quickServiceItemId = itemId
            btn_search_khedma_Click(btn_search_khedma, EventArgs.Empty, 0L)
        Finally
            quickServiceItemId = 0
            ' The flag stays True only while EditValue is cleared, so QuickServiceClosed and
            ' AddQuickServiceFromEditor ignore that change. The inner Finally resets it even if
            ' the assignment throws.
            quickServiceBinding = True
            Try
                QuickServiceLookup.EditValue = Nothing
            Finally
                quickServiceBinding = False
            End Try
            If QuickServicePanel.Visible AndAlso QuickServicePanel.Enabled Then
                QuickServiceLookup.Focus()
            End If
        End Try
    End Sub

    ''' <summary>Display name of a loaded service row, for user-facing prompts.</summary>
    Private Function QuickServiceName(itemId As Long) As String
        ' Reads from the lookup's own data source, so an id not in the loaded list, or a lookup
        ' without a table, yields "" and the prompt shows empty quotes.
        Dim dt = TryCast(QuickServiceLookup.Properties.DataSource, DataTable)
        If dt Is Nothing Then Return ""
        Dim matchRow = dt.Rows.Cast(Of DataRow)().FirstOrDefault(Function(r) CLng(r("ItemID")) = itemId)
        Return If(matchRow Is Nothing, "", Convert.ToString(matchRow("DisplayName"), Globalization.CultureInfo.CurrentCulture))
    End Function

    ''' <summary>True when the current invoice already carries the given service.</summary>
    Private Function QuickServiceAlreadyOnInvoice(itemId As Long) As Boolean
        ' Before the invoice lines table exists, or if it has no ItemID column, no service counts
        ' as a duplicate.
        If khedmaDt Is Nothing OrElse Not khedmaDt.Columns.Contains("ItemID") Then Return False
        Return khedmaDt.Rows.Cast(Of DataRow)().Any(Function(row) CLng(row("ItemID")) = itemId)
    End Function

#Region "Laboratory result labels"

    ''' <summary>
    ''' Prints the specimen labels of the laboratory services on an invoice that is
    ''' not yet published, taking one service order per laboratory clinic
    ''' (LabClinicCheck). Returns the number of labels printed.
    ''' </summary>
    Friend Function PrintLaboratoryLabelsForInvoice(fatoraId As Long, documentType As Long,
                                                   Optional documentOnly As Boolean = False) As Integer
        ' Nothing is queried or printed without a positive invoice id, with reception label
        ' printing turned off, or without a lab clinic check. Each of these returns 0.
        If fatoraId <= 0 OrElse Not LabLabelPrinting.LabelsAtReception() Then Return 0
        Dim labClinic = MedicalServiceExecutionService.LabClinicCheck
        If labClinic Is Nothing Then Return 0
        Dim connectionString = MedicalClinicalSql.ConnectionString()
        Dim userNo = MedicalClinicalSql.UserNo()
        Dim orderIds As New List(Of Guid)
        Dim clinics As New HashSet(Of Long)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' The join keeps only invoices whose state row has IsPublishing=0, and cancelled
            ' executions are skipped. Ordering by IDNumber decides which order represents each
            ' clinic below.
            Using cmd As New SqlCommand(
                "SELECT e.MedicalServiceID,e.EiadaNo FROM dbo.TblMedicalServiceExecution e " &
                "JOIN dbo.TblMedicalServiceInvoiceState p ON p.FatoraID=e.FatoraID AND p.DocumentType=e.DocumentType AND p.IsPublishing=0 " &
                "WHERE e.FatoraID=@bill AND e.DocumentType=@type AND e.Status<>N'Cancelled' ORDER BY e.IDNumber", cn)
                cmd.Parameters.Add("@bill", SqlDbType.BigInt).Value = fatoraId
                cmd.Parameters.Add("@type", SqlDbType.BigInt).Value = documentType
                Using rdr = cmd.ExecuteReader()
                    Do While rdr.Read()
                        Dim clinic = rdr.GetInt64(1)
                        ' HashSet.Add is False for a clinic already seen, so only the first lab
                        ' order per clinic is kept. For rows (A, clinic 5), (B, clinic 5), (C,
                        ' clinic 7), with both clinics passing labClinic, orders A and C are
                        ' printed.
                        If labClinic(clinic) AndAlso clinics.Add(clinic) Then orderIds.Add(rdr.GetGuid(0))
                    Loop
                End Using
            End Using
        End Using
        Dim printedLabels = 0
        For Each orderId In orderIds
            ' Each kept order's context is loaded and passed to EnsureRequestTubes with False.
            ' Labels are printed only when tubes come back, and the total sums what
            ' PrintSpecimenLabels reports.
            Dim request = LabResultService.EnsureRequestTubes(
                MedicalServiceExecutionService.LoadContext(connectionString, orderId, userNo), userNo, False)
            If request.Count <> 0 Then
                printedLabels += LabResultPrinting.PrintSpecimenLabels(
                    connectionString, request.Select(Function(tube) tube.IDNumber).ToList(), userNo, Me, documentOnly)
            End If
        Next
        Return printedLabels
    End Function

    ''' <summary>
    ''' The invoice id and document type are read from the form's current fields. With documentOnly
    ''' False, labels are printed rather than only documented.
    ''' </summary>
    Private Sub PrintLaboratoryLabelsAfterReceipt()
        Try
            PrintLaboratoryLabelsForInvoice(CLng(OBJ.ToDec(FatoraID.Text, Nothing)),
                                            CLng(OBJ.ToDec(DocumentType_Sheet, Nothing)), False)
        Catch ex As Exception
            ' Printing the labels is auxiliary: a printing problem is reported
            ' as a message instead of interrupting the receipt flow.
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "لم تُطبع ملصقات عينات المختبر.", ex,
                "FrmSickFatora.PrintLaboratoryLabelsAfterReceipt", Me,
                "لم تُطبع ملصقات عينات المختبر: " & ex.Message, MessageBoxIcon.Information, "")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Builds the inline quick-entry panel at the top of SideFill2: a caption,
    ''' a search-as-you-type service lookup, a hint label and a services-window
    ''' button. The panel starts hidden.
    ''' </summary>
    Private Sub InitializeQuickServiceSearch()
        ' The controls are created in code. BeginInit/EndInit and SuspendLayout/ResumeLayout
        ' bracket the whole setup so layout runs once at the end.
        QuickServicePanel = New DevExpress.XtraEditors.PanelControl()
        QuickServiceCaption = New DevExpress.XtraEditors.LabelControl()
        QuickServiceLookup = New DevExpress.XtraEditors.LookUpEdit()
        QuickServiceTip = New DevExpress.XtraEditors.LabelControl()
        QuickServiceWindow = New DevExpress.XtraEditors.SimpleButton()
        DirectCast(Me.QuickServicePanel, System.ComponentModel.ISupportInitialize).BeginInit()
        DirectCast(Me.QuickServiceLookup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.QuickServicePanel.SuspendLayout()
        '
        'QuickServicePanel
        '
        Me.QuickServicePanel.Name = "QuickServicePanel"
        Me.QuickServicePanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.QuickServicePanel.Height = 42
        Me.QuickServicePanel.Padding = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.QuickServicePanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        ' Hidden at start, which makes FocusServicesEntry fall back to the services search button
        ' until the panel is shown.
        Me.QuickServicePanel.Visible = False
        '
        'QuickServiceCaption
        '
        Me.QuickServiceCaption.Name = "QuickServiceCaption"
        Me.QuickServiceCaption.Text = "إضافة خدمة"
        Me.QuickServiceCaption.Dock = System.Windows.Forms.DockStyle.Right
        Me.QuickServiceCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.QuickServiceCaption.Width = 96
        Me.QuickServiceCaption.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Bold)
        Me.QuickServiceCaption.Appearance.Options.UseFont = True
        Me.QuickServiceCaption.Appearance.Options.UseTextOptions = True
        Me.QuickServiceCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.QuickServiceCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'QuickServiceTip
        '
        Me.QuickServiceTip.Name = "QuickServiceTip"
        Me.QuickServiceTip.Text = "Enter للإضافة • Enter على الفراغ لنافذة الخدمات (Ctrl+Enter)"
        Me.QuickServiceTip.Dock = System.Windows.Forms.DockStyle.Left
        Me.QuickServiceTip.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.QuickServiceTip.Width = 320
        Me.QuickServiceTip.Appearance.Options.UseTextOptions = True
        Me.QuickServiceTip.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.QuickServiceTip.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        '
        'QuickServiceLookup
        '
        Me.QuickServiceLookup.Name = "QuickServiceLookup"
        Me.QuickServiceLookup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.QuickServiceLookup.TabStop = True
        ' The default buttons are replaced by a single combo arrow.
        Me.QuickServiceLookup.Properties.Buttons.Clear()
        Me.QuickServiceLookup.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.QuickServiceLookup.Properties.NullText = ""
        Me.QuickServiceLookup.Properties.NullValuePrompt = "اكتب جزءًا من اسم الخدمة (عربي أو إنجليزي) أو رقمها..."
        Me.QuickServiceLookup.Properties.NullValuePromptShowForEmptyValue = True
        ' These members match the columns built by LoadQuickServices. The selected EditValue is
        ' therefore the ItemID that AddQuickServiceFromEditor converts to Int64.
        Me.QuickServiceLookup.Properties.DisplayMember = "DisplayName"
        Me.QuickServiceLookup.Properties.ValueMember = "ItemID"
        Me.QuickServiceLookup.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
        Me.QuickServiceLookup.Properties.SearchMode = DevExpress.XtraEditors.Controls.SearchMode.AutoComplete
        Me.QuickServiceLookup.Properties.DropDownRows = 12
        Me.QuickServiceLookup.Properties.ShowFooter = False
        Me.QuickServiceLookup.Properties.PopupWidth = 620
        ' The three popup columns total 590 pixels, inside the 620-pixel popup width.
        Me.QuickServiceLookup.Properties.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {
            New DevExpress.XtraEditors.Controls.LookUpColumnInfo("DisplayName", "الخدمة", 300),
            New DevExpress.XtraEditors.Controls.LookUpColumnInfo("OtherName", "الاسم الآخر", 220),
            New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ExamNo", "الرقم", 70)})
        '
        'QuickServiceWindow
        '
        Me.QuickServiceWindow.Name = "QuickServiceWindow"
        Me.QuickServiceWindow.Text = "نافذة الخدمات"
        Me.QuickServiceWindow.ToolTip = "اختيار عدة خدمات من نافذة الخدمات (Ctrl+Enter)"
        Me.QuickServiceWindow.Dock = System.Windows.Forms.DockStyle.Left
        Me.QuickServiceWindow.Width = 118
        Me.QuickServiceWindow.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        ' The button icon is SVG text stored as the string resource QuickServiceWindowSvg, encoded
        ' as UTF-8 into a stream for SvgImage.FromStream.
        Me.QuickServiceWindow.ImageOptions.SvgImage = DevExpress.Utils.Svg.SvgImage.FromStream(
            New System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(
            New System.ComponentModel.ComponentResourceManager(GetType(FrmSickFatora)).GetString("QuickServiceWindowSvg"))))
        Me.QuickServiceWindow.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.QuickServiceWindow.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopRight
        '
        'QuickServicePanel children
        '
        Me.QuickServicePanel.Controls.Add(Me.QuickServiceLookup)
        Me.QuickServicePanel.Controls.Add(Me.QuickServiceTip)
        Me.QuickServicePanel.Controls.Add(Me.QuickServiceCaption)
        Me.QuickServicePanel.Controls.Add(Me.QuickServiceWindow)
        DirectCast(Me.QuickServiceLookup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        DirectCast(Me.QuickServicePanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.QuickServicePanel.ResumeLayout(False)
        '
        'SideFill2
        '
        Me.SideFill2.Controls.Add(Me.QuickServicePanel)
        ' Moving the panel to the end of the collection makes it dock first among SideFill2's
        ' children, keeping it at the very top above the other top-docked content.
        Me.SideFill2.Controls.SetChildIndex(Me.QuickServicePanel, Me.SideFill2.Controls.Count - 1)
    End Sub

    ''' <summary>
    ''' Pending grid edits are committed first, so the focused row reflects what the user sees. A
    ''' row without a parsable, non-empty MedicalServiceID counts as not yet saved.
    ''' </summary>
    Private Sub BtnServiceArchive_Click(sender As Object, e As EventArgs) Handles BtnServiceArchive.Click
        Try
            GridView1.PostEditor()
            GridView1.UpdateCurrentRow()
            Dim row = GridView1.GetFocusedDataRow()
            Dim serviceOrderId As Guid
            If row Is Nothing OrElse
               Not row.Table.Columns.Contains("MedicalServiceID") OrElse
               Not Guid.TryParse(Convert.ToString(row("MedicalServiceID"), Globalization.CultureInfo.InvariantCulture), serviceOrderId) OrElse
               serviceOrderId = Guid.Empty Then
                ShowSaveServiceFirst()
                Return
            End If
            ' A non-empty message from CheckSavedArchiveLine stops the flow, and the message is
            ' shown as information.
            Dim savedLineMessage = CheckSavedArchiveLine(serviceOrderId)
            If savedLineMessage.Length > 0 Then
                XtraMessageBox.Show(Me, savedLineMessage, "أرشيف الخدمة", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            MedicalServicePermissions.Configure()
            Dim context = MedicalServiceExecutionService.LoadContext(MedicalClinicalSql.ConnectionString(), serviceOrderId, MedicalClinicalSql.UserNo())
            ' The stored order must belong to this form's invoice, SickNo and document type, so an
            ' id from another invoice is treated as an unsaved line.
            If context.FatoraID <> Convert.ToInt64(OBJ.ToDec(FatoraID.Text, Nothing)) OrElse
               context.SickNo <> Convert.ToInt64(OBJ.ToDec(SickNo.Text, Nothing)) OrElse
               context.DocumentType <> Convert.ToInt64(DocumentType_Sheet, Globalization.CultureInfo.InvariantCulture) Then
                ShowSaveServiceFirst()
                Return
            End If
            ' The grid row's ItemID, EiadaNo and DocNo must also equal the stored values. A line
            ' edited after saving still asks to be saved first.
            If Not ArchiveLineMatches(row, "ItemID", context.ItemID) OrElse
               Not ArchiveLineMatches(row, "EiadaNo", context.EiadaNo) OrElse
               Not ArchiveLineMatches(row, "DocNo", context.DocNo) Then
                ShowSaveServiceFirst()
                Return
            End If
            ' Lab orders show their approved results instead of the execution archive.
            If context.IsLab Then
                ShowApprovedLabResults(serviceOrderId)
                Return
            End If
            ' The archive opens as a modal dialog owned by this form and is disposed when it
            ' closes.
            Using archive As New FrmMedicalServiceExecution()
                archive.ConnectionString = MedicalClinicalSql.ConnectionString()
                archive.ServiceOrderId = serviceOrderId
                archive.SelectedEiadaNo = context.EiadaNo
                archive.ShowDialog(Me)
            End Using
        Catch ex As Exception
            ' Any failure while checking or opening the archive is reported as a message, and the
            ' form stays open.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر فتح أرشيف الخدمة المحددة.", ex, "FrmSickFatora.BtnServiceArchive_Click", Me, "تعذر فتح أرشيف الخدمة المحددة." & Environment.NewLine & ex.Message, MessageBoxIcon.Exclamation, "")
        End Try
    End Sub

End Class
