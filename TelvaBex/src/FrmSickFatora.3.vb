' Adds a medical-order mode to the invoice form, plus a quick-service lookup that is used outside
' that mode. On the first Shown, order mode checks that the selected patient, encounter and clinic
' values agree with the form's fields and prepares the order context. It then records a text
' fingerprint of the header fields and the khedmaDt draft. While in order mode, most invoice
' controls are hidden behind the header and command panels built in InitializeMedicalOrderLayout,
' and each order button runs VerifyMedicalOrderContext before calling the existing search or save
' handler. On closing, the fingerprint is recomputed and compared with the baseline to decide
' whether to ask about unsaved changes.
Imports System.Data.SqlClient
Imports System.IO
Imports Newtonsoft.Json.Linq
Imports System.Net.Http
Imports System.Globalization

Imports TelvaBex.ModelsCustom

Imports Microsoft.Web.WebView2
Imports Microsoft.Web.WebView2.WinForms
Imports Microsoft.Web.WebView2.Core

Imports DevExpress.XtraEditors
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.LookAndFeel
Imports DevExpress.Spreadsheet

Imports DevExpress.XtraReports.UI

Imports System.Web.Script.Serialization
Imports System.Web
Imports DevExpress.XtraCharts.Designer.Native
Imports DevExpress.DataProcessing.InMemoryDataProcessor
Imports DevExpress.Office.Utils
Imports DevExpress.Office.PInvoke
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports
Imports DevExpress.DocumentView

Partial Public Class FrmSickFatora
Inherits XtraForm

    ''' <summary>
    ''' Runs at most once per form, because orderInitialized is set before any other work. The
    ''' context counts as ready only when the form holds no saved invoice (FatNo = 0), the patient,
    ''' enter and encounter fields equal the Selected values, and both SelectedDocNo and
    ''' SelectedEiadaNo are positive.
    ''' </summary>
    Private Sub InitializeMedicalOrder(sender As Object, e As EventArgs) Handles Me.Shown
        If Not MedicalOrderMode OrElse orderInitialized Then Return
        orderInitialized = True
        ' AndAlso binds tighter than OrElse, so the FatType test reads as Tmp_Fat, or Ewa_Fat with
        ' a positive SelectedEnterNo. For example, FatType "Ewa_Fat" with SelectedEnterNo = 0
        ' makes the context not ready.
        orderContextReady = SelectedSickNo > 0 _
                            AndAlso CLng(OBJ.ToDec(SickNo.Text, Nothing)) = SelectedSickNo _
                            AndAlso FatNo = 0 _
                            AndAlso (FatType = "Tmp_Fat" OrElse SelectedEnterNo > 0 AndAlso FatType = "Ewa_Fat") _
                            AndAlso CLng(OBJ.ToDec(EnterNo.Text, Nothing)) = SelectedEnterNo _
                            AndAlso CLng(OBJ.ToDec(SourceEncounterID.Text, Nothing)) = SelectedSourceEncounterID _
                            AndAlso SelectedDocNo > 0 AndAlso SelectedEiadaNo > 0
        Dim orderError = ""
        If orderContextReady Then
            Try
                ' Any exception from this call moves the form into the not-ready branch below, and
                ' its message is shown in OrderContextLabel.
                PrepareMedicalOrderContext()
            Catch ex As Exception
                orderContextReady = False
                orderError = ex.Message
            End Try
        End If

        If orderContextReady Then
            OrderPatientLabel.Text = "المريض: " & SickName.Text & "   |   رقم الملف: " & SelectedSickNo.ToString()
            OrderContextLabel.Text = "الطبيب الطالب: " & SelectedDocName & "   |   القسم: " & SelectedEiadaName _
                & If(SelectedEnterNo > 0, "   |   الدخول: " & SelectedEnterNo.ToString(), "")
            ' The baseline is taken after the context is prepared and the labels are filled.
            ' ConfirmOrderClose then prompts only when the fields or the draft rows have changed
            ' since this point.
            orderBaseline = MedicalOrderFingerprint()
            If OpenServicesOnShow Then
                ' BeginInvoke defers opening the service search until the Shown handlers have
                ' returned. The lambda checks IsDisposed and Enabled again because the form may
                ' have closed, or the button may have been disabled, in the meantime.
                BeginInvoke(CType(Sub()
                                      If Not IsDisposed AndAlso BtnOrderServices.Enabled Then AddOrderServices(BtnOrderServices, EventArgs.Empty)
                                  End Sub, Action))
            End If
        Else
            ' orderContextReady stays False here, so ApplyMedicalOrderPresentation keeps all three
            ' order buttons disabled whenever it runs.
            OrderPatientLabel.Text = "تعذر تحميل سياق طلب الخدمات؛ أغلق الشاشة وأعد فتحها من عيادتي."
            OrderContextLabel.Text = orderError
            OrderGuidance.Text = "الطلب غير جاهز للإدخال؛ ارجع إلى عيادتي وأعد فتحه من مقابلة المريض."
            OrderGuidance.ToolTip = OrderGuidance.Text
        End If
        ' Runs whether or not the context was prepared.
        ApplyMedicalFinancialPrivacy()
    End Sub

    ''' <summary>
    ''' Setting Visible on these controls raises the VisibleChanged events that
    ''' OrderPresentationChanged handles, and that handler calls this method again.
    ''' applyingOrderPresentation blocks that recursion. The method also does nothing until
    ''' InitializeMedicalOrderLayout has created OrderHeaderPanel.
    ''' </summary>
    Private Sub ApplyMedicalOrderPresentation()
        If Not MedicalOrderMode OrElse applyingOrderPresentation OrElse OrderHeaderPanel Is Nothing Then Return
        applyingOrderPresentation = True
        Try
            Text = "طلب خدمات"
            SideTop.Visible = False
            GroupControl1.Visible = False
            PanelControl2.Visible = False
            visit_type.Visible = False
            OrderHeaderPanel.Visible = True
            OrderCommandsPanel.Visible = True
            ' Only the five listed columns stay visible. Every other column is hidden and also
            ' removed from the customization form, so the user cannot show it again.
            For Each column As DevExpress.XtraGrid.Columns.GridColumn In GridView1.Columns
                Select Case column.FieldName
                    Case "EiadaTypeName", "EiadaName", "DocName", "ItemName", "Kmia"
                        Continue For
                End Select
                column.Visible = False
                column.OptionsColumn.AllowShowHide = False
                column.OptionsColumn.ShowInCustomizationForm = False
            Next
            ' Each order button is enabled only if the context is ready and its underlying invoice
            ' button is enabled. Because EnabledChanged on those buttons re-runs this method,
            ' disabling BtnSave elsewhere also disables BtnOrderSave.
            BtnOrderServices.Enabled = orderContextReady AndAlso btn_search_khedma.Enabled
            BtnOrderMaterial.Enabled = orderContextReady AndAlso btn_search_item.Enabled
            BtnOrderSave.Enabled = orderContextReady AndAlso BtnSave.Enabled
        Finally
            ' The guard is cleared in Finally so that a failure part-way through does not block
            ' later re-application.
            applyingOrderPresentation = False
        End Try
    End Sub

    ''' <summary>
    ''' Re-applies the order presentation whenever other code changes the visibility of a hidden
    ''' panel or the enabled state of a mirrored button.
    ''' </summary>
    Private Sub OrderPresentationChanged(sender As Object, e As EventArgs) Handles SideTop.VisibleChanged,
                                                                                   PanelControl2.VisibleChanged,
                                                                                   GroupControl1.VisibleChanged,
                                                                                   BtnSave.EnabledChanged,
                                                                                   btn_search_item.EnabledChanged,
                                                                                   btn_search_khedma.EnabledChanged,
                                                                                   visit_type.VisibleChanged
        ApplyMedicalOrderPresentation()
    End Sub

    ''' <summary>
    ''' Always returns True outside order mode. In order mode, the form must still match the order:
    ''' same patient, enter and encounter numbers, VisitFatra equal to orderPeriod, PayMethod index
    ''' 1 and a zero total_almadfo. For example, if SickNo is changed to 121 while SelectedSickNo is
    ''' 120, the warning is shown and the caller's action is skipped.
    ''' </summary>
    Private Function VerifyMedicalOrderContext() As Boolean
        If Not MedicalOrderMode Then Return True
        If orderContextReady AndAlso CLng(OBJ.ToDec(SickNo.Text, Nothing)) = SelectedSickNo _
                AndAlso CLng(OBJ.ToDec(EnterNo.Text, Nothing)) = SelectedEnterNo _
                AndAlso CLng(OBJ.ToDec(SourceEncounterID.Text, Nothing)) = SelectedSourceEncounterID _
                AndAlso VisitFatra.Text = orderPeriod _
                AndAlso PayMethod.SelectedIndex = 1 _
                AndAlso OBJ.ToDec(total_almadfo.Text, Nothing) = 0 Then Return True
        XtraMessageBox.Show(Me, "بيانات المريض أو الدخول لا تطابق طلب عيادتي. لم يتم الحفظ؛ أعد فتح الطلب.",
                            "طلب خدمات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Return False
    End Function

    Private Sub AddOrderServices(sender As Object, e As EventArgs) Handles BtnOrderServices.Click
        If MedicalOrderMode AndAlso btn_search_khedma.Enabled AndAlso VerifyMedicalOrderContext() Then
            ' Delegates to the invoice form's service search handler, with 0 as its third
            ' argument.
            btn_search_khedma_Click(btn_search_khedma, e, 0)
        End If
    End Sub

    Private Sub AddOrderMaterial(sender As Object, e As EventArgs) Handles BtnOrderMaterial.Click
        If MedicalOrderMode AndAlso btn_search_item.Enabled AndAlso VerifyMedicalOrderContext() Then
            ' Reuses the same search handler as the services button, passing btn_search_item as
            ' the sender.
            btn_search_khedma_Click(btn_search_item, e, 0)
        End If
    End Sub

    Private Sub SaveMedicalOrder(sender As Object, e As EventArgs) Handles BtnOrderSave.Click
        If MedicalOrderMode AndAlso BtnSave.Enabled AndAlso VerifyMedicalOrderContext() Then
            ' Commits any cell still being edited and the current row to the data source, so an
            ' unfinished grid edit is included in the save.
            GridView1.PostEditor()
            GridView1.UpdateCurrentRow()
            BtnSave_Click(BtnSave, e)
        End If
    End Sub

    Private Sub OrderModeKeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Escape with no modifier keys closes the form only when VelratoEscClose.ShouldClose
        ' allows it. Close still passes through ConfirmOrderClose.
        If MedicalOrderMode AndAlso e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None _
                AndAlso VelratoEscClose.ShouldClose(Me) Then
            ' Marks the key as handled so it is not processed further once the close starts.
            e.Handled = True
            Close()
        End If
    End Sub

    ''' <summary>
    ''' Builds a comparable snapshot of the order from the five header edits, one per line, followed
    ''' by the draft rows written as XML without schema. Any change to a header value or to a row
    ''' value yields a different string. When khedmaDt is Nothing, only the header lines are
    ''' included.
    ''' </summary>
    Private Function MedicalOrderFingerprint() As String
        Using writer As New StringWriter(CultureInfo.InvariantCulture)
            For Each edit In {SickNo, EnterNo, DocNo, EiadaNo, SourceEncounterID}
                writer.WriteLine(edit.Text)
            Next
            If khedmaDt IsNot Nothing Then
                ' A copy is serialized so that renaming the table does not alter khedmaDt itself.
                Using draft = khedmaDt.Copy()
                    draft.TableName = "OrderDraft"
                    draft.WriteXml(writer, XmlWriteMode.IgnoreSchema)
                End Using
            End If
            Return writer.ToString()
        End Using
    End Function

    Private Sub ConfirmOrderClose(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Skipped during the save started from this handler (closingOrderSave) and after a
        ' successful save, so a saved order closes without a prompt.
        If MedicalOrderMode AndAlso orderContextReady AndAlso Not closingOrderSave AndAlso Not LastInvoiceSaveSucceeded Then
            ' Grid edits are committed first so that a change still in the editor counts toward
            ' the fingerprint comparison.
            GridView1.PostEditor()
            GridView1.UpdateCurrentRow()
            ' Nothing changed since InitializeMedicalOrder, so the close proceeds without a
            ' prompt.
            If orderBaseline = MedicalOrderFingerprint() Then Return
            ' DefaultButtonIndex 2 selects Cancel, the third entry in Buttons, so pressing Enter
            ' keeps the form open.
            Dim closeArgs As New XtraMessageBoxArgs() With {.Owner = Me, .Caption = "طلب غير محفوظ", .Text = "هل تريد حفظ طلب الخدمات قبل الإغلاق؟", .Buttons = {DialogResult.Yes, DialogResult.No, DialogResult.Cancel}, .DefaultButtonIndex = 2}
            ' Relabels the three standard buttons just before the box is displayed.
            AddHandler closeArgs.Showing, Sub(s, a)
                                              a.Buttons(DialogResult.Yes).Text = "حفظ"
                                              a.Buttons(DialogResult.No).Text = "تجاهل"
                                              a.Buttons(DialogResult.Cancel).Text = "إلغاء"
                                          End Sub
            ' Choosing No falls through the Select without setting e.Cancel, so the form closes
            ' and the draft is discarded.
            Select Case XtraMessageBox.Show(closeArgs)
                Case DialogResult.Cancel
                    e.Cancel = True
                Case DialogResult.Yes
                    ' The flag stops this handler from prompting again if the save leads back into
                    ' FormClosing. It is reset in Finally even when the save throws.
                    closingOrderSave = True
                    Try
                        SaveMedicalOrder(BtnOrderSave, EventArgs.Empty)
                        ' The close goes ahead only if the save reports success. A failed save
                        ' leaves the form open with the draft intact.
                        e.Cancel = Not LastInvoiceSaveSucceeded
                    Finally
                        closingOrderSave = False
                    End Try
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Creates the order header, the command panel and its buttons, all hidden until
    ''' ApplyMedicalOrderPresentation shows them. WinForms docks children in reverse order of
    ''' addition, so the Fill label, added first, takes the space left after the Top patient label
    ''' and the Bottom guidance label.
    ''' </summary>
    Private Sub InitializeMedicalOrderLayout()
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(FrmSickFatora))

        Me.OrderHeaderPanel = New DevExpress.XtraEditors.PanelControl()
        Me.OrderCommandsPanel = New DevExpress.XtraEditors.PanelControl()
        Me.OrderPatientLabel = New DevExpress.XtraEditors.LabelControl()
        Me.OrderContextLabel = New DevExpress.XtraEditors.LabelControl()

        Me.OrderHeaderPanel.Name = "OrderHeaderPanel"
        Me.OrderHeaderPanel.TabIndex = 0
        Me.OrderHeaderPanel.TabStop = False
        Me.OrderHeaderPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.OrderHeaderPanel.Height = 128
        Me.OrderHeaderPanel.Padding = New System.Windows.Forms.Padding(10, 4, 10, 4)
        Me.OrderHeaderPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.OrderHeaderPanel.Visible = False

        Me.OrderCommandsPanel.Name = "OrderCommandsPanel"
        Me.OrderCommandsPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.OrderCommandsPanel.Height = 49
        Me.OrderCommandsPanel.Padding = New System.Windows.Forms.Padding(4)
        Me.OrderCommandsPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.OrderCommandsPanel.Visible = False

        Me.OrderPatientLabel.Name = "OrderPatientLabel"
        Me.OrderPatientLabel.Text = ""
        Me.OrderPatientLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.OrderPatientLabel.Height = 36
        Me.OrderPatientLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.OrderPatientLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Bold)
        Me.OrderPatientLabel.Appearance.Options.UseFont = True
        Me.OrderPatientLabel.Appearance.Options.UseTextOptions = True
        Me.OrderPatientLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.OrderPatientLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.OrderPatientLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap

        Me.OrderContextLabel.Name = "OrderContextLabel"
        Me.OrderContextLabel.Text = ""
        Me.OrderContextLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.OrderContextLabel.Height = 36
        Me.OrderContextLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.OrderContextLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular)
        Me.OrderContextLabel.Appearance.Options.UseFont = True
        Me.OrderContextLabel.Appearance.Options.UseTextOptions = True
        Me.OrderContextLabel.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.OrderContextLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.OrderContextLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.OrderHeaderPanel.Controls.Add(Me.OrderContextLabel)
        Me.OrderHeaderPanel.Controls.Add(Me.OrderPatientLabel)
        Me.OrderGuidance = New DevExpress.XtraEditors.LabelControl()
        Me.OrderGuidance.Name = "WorkflowGuidance"
        Me.OrderGuidance.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.OrderGuidance.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.OrderGuidance.Height = 32
        Me.OrderGuidance.Padding = New System.Windows.Forms.Padding(12, 2, 12, 2)
        Me.OrderGuidance.Appearance.Font = New System.Drawing.Font("Segoe UI", 9.5!)
        Me.OrderGuidance.Appearance.Options.UseFont = True
        Me.OrderGuidance.Appearance.Options.UseTextOptions = True
        Me.OrderGuidance.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.OrderGuidance.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.OrderGuidance.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.OrderGuidance.Text = "ابحث عن الخدمات في كل الأقسام وأضفها، ثم اضغط «حفظ الطلب»."
        Me.OrderGuidance.ToolTip = Me.OrderGuidance.Text
        Me.OrderHeaderPanel.Controls.Add(Me.OrderGuidance)

        ' The three buttons dock Right in reverse order of addition. BtnOrderMaterial therefore
        ' sits at the far right, followed by BtnOrderSave, then BtnOrderServices.
        Me.BtnOrderServices = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOrderServices.Name = "BtnOrderServices"
        Me.BtnOrderServices.Text = "إضافة خدمات"
        Me.BtnOrderServices.ToolTip = "إضافة خدمات"
        Me.BtnOrderServices.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnOrderServices.Size = New System.Drawing.Size(155, 41)
        Me.BtnOrderServices.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.BtnOrderServices.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        ' Borrows the SVG image resources of the existing invoice buttons so each order button
        ' matches the action it forwards to.
        Me.BtnOrderServices.ImageOptions.SvgImage = CType(resources.GetObject("btn_search_khedma.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnOrderServices.ImageOptions.SvgImageSize = New System.Drawing.Size(22, 22)
        Me.BtnOrderServices.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.OrderCommandsPanel.Controls.Add(Me.BtnOrderServices)

        Me.BtnOrderSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOrderSave.Name = "BtnOrderSave"
        Me.BtnOrderSave.Text = "حفظ الطلب"
        Me.BtnOrderSave.ToolTip = "حفظ الطلب"
        Me.BtnOrderSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnOrderSave.Size = New System.Drawing.Size(145, 41)
        Me.BtnOrderSave.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.BtnOrderSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnOrderSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnOrderSave.ImageOptions.SvgImageSize = New System.Drawing.Size(22, 22)
        Me.BtnOrderSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleRight
        Me.OrderCommandsPanel.Controls.Add(Me.BtnOrderSave)

        Me.BtnOrderMaterial = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnOrderMaterial.Name = "BtnOrderMaterial"
        Me.BtnOrderMaterial.Text = ""
        Me.BtnOrderMaterial.ToolTip = "إضافة مادة"
        Me.BtnOrderMaterial.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnOrderMaterial.Size = New System.Drawing.Size(51, 41)
        Me.BtnOrderMaterial.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.BtnOrderMaterial.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnOrderMaterial.ImageOptions.SvgImage = CType(resources.GetObject("btn_search_item.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnOrderMaterial.ImageOptions.SvgImageSize = New System.Drawing.Size(22, 22)
        Me.BtnOrderMaterial.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.OrderCommandsPanel.Controls.Add(Me.BtnOrderMaterial)

        Me.Controls.Add(Me.OrderHeaderPanel)

        Me.SideFill2.Controls.Add(Me.OrderCommandsPanel)
        ' Moving the panel to the last child index makes it dock before the other children of
        ' SideFill2, so it claims the bottom edge first.
        Me.SideFill2.Controls.SetChildIndex(Me.OrderCommandsPanel, Me.SideFill2.Controls.Count - 1)
    End Sub

    Private Sub QuickServicesShown(sender As Object, e As EventArgs) Handles Me.Shown
        RefreshQuickServices()
    End Sub

    Private Sub QuickServicesContextChanged(sender As Object, e As EventArgs) Handles EiadaNo.TextChanged, btn_search_khedma.EnabledChanged
        ' TextChanged can fire while the form is still being set up. Waiting for the handle keeps
        ' the lookup from loading before the form exists on screen.
        If IsHandleCreated Then RefreshQuickServices()
    End Sub

    ''' <summary>
    ''' Shows the quick-service panel only outside order mode and for a positive clinic number, and
    ''' shows btn_search_khedma in its place otherwise. The list is reloaded only when the clinic
    ''' differs from quickServiceClinic. For example, if clinic 5 is already loaded, a second call
    ''' for 5 only updates visibility and enabled state.
    ''' </summary>
    Private Sub RefreshQuickServices()
        If QuickServicePanel Is Nothing OrElse IsDisposed Then Return
        Dim clinic As Long = CLng(OBJ.ToDec(EiadaNo.Text, Nothing))
        Dim show = Not MedicalOrderMode AndAlso clinic > 0
        QuickServicePanel.Visible = show
        QuickServicePanel.Enabled = show AndAlso btn_search_khedma.Enabled
        btn_search_khedma.Visible = Not show
        If Not show OrElse clinic = quickServiceClinic Then Return
        ' LabClinicCheck may be Nothing. In that case the lab sub-group flag is False for every
        ' clinic.
        Dim labCheck As Func(Of Long, Boolean) = MedicalServiceExecutionService.LabClinicCheck
        Dim needsSubGroup = show AndAlso labCheck IsNot Nothing AndAlso labCheck(clinic)
        ' quickServiceBinding stays raised only while the lookup is being rebound, and Finally
        ' clears it on every path.
        quickServiceBinding = True
        Try
            QuickServiceLookup.Properties.DataSource = LoadQuickServices(clinic, needsSubGroup)
            QuickServiceLookup.EditValue = Nothing
            quickServiceClinic = clinic
            quickServiceIsLab = needsSubGroup
        Catch ex As Exception
            ' On a load failure the panel is hidden and the search button restored.
            ' quickServiceClinic becomes -1, which no positive clinic number equals, so the next
            ' refresh tries the load again.
            QuickServiceLookup.Properties.DataSource = Nothing
            QuickServicePanel.Visible = False
            btn_search_khedma.Visible = True
            quickServiceClinic = -1
            Trace.TraceWarning("Quick lab service list: " & ex.GetType().Name)
        Finally
            quickServiceBinding = False
        End Try
    End Sub

End Class
