' Shows laboratory results in two modes. In service mode, ConfigureService sets the context first,
' and LoadServiceLab then binds that one service as a single-row table where only the result can
' be edited. SaveServiceLab writes the result back and reloads it. In legacy mode, FillGrid lists
' a doctor's visits for one day, and OpenSelectedPatientResult opens a preselected invoice when
' the form is shown. serviceLabEnabled makes the legacy routines return early. bindingServiceLab
' stops dirty tracking while the grid is rebuilt, and serviceLabDirty drives the unsaved-result
' prompt on close.
Imports DevExpress.Spreadsheet.Implementation
Imports DevExpress.Utils.DragDrop
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Filtering.Templates
Imports DevExpress.XtraEditors.Mask.PostProcess
Imports DevExpress.XtraSpreadsheet.Tools
Imports DevExpress.XtraTreeList.Columns
Imports CalbeRo
Imports TwainDotNet
Imports TwainDotNet.WinFroms
Imports System.Drawing.Printing

Partial Public Class FrmLabResult
    Inherits DevExpress.XtraEditors.XtraForm

    Public Property Frm_load As Int64
    ''' <summary>
    ''' OpenSelectedPatientResult reads SelectedSickNo and SelectedFatoraID, and acts only when both
    ''' are positive; LegacyArchiveReadOnly then locks the opened invoice.
    ''' </summary>
    Public Property SelectedSickNo As Int64
    Public Property SelectedFatoraID As Int64
    Public Property LegacyArchiveReadOnly As Boolean

    ''' <summary>
    ''' Set only after a successful save, and nothing here clears it again.
    ''' </summary>
    Public ReadOnly Property ServiceResultSaved As Boolean
        Get
            Return serviceResultSavedValue
        End Get
    End Property

    ''' <summary>
    ''' Once a service is bound, a call with another MedicalServiceID throws. Read-only mode is
    ''' sticky: a first call with True and a second with False leaves the form read-only.
    ''' </summary>
    Public Sub ConfigureService(cs As String, context As MedicalServiceContext, Optional readOnlyMode As Boolean = False)
        If context Is Nothing OrElse context.MedicalServiceID = Guid.Empty OrElse Not context.IsLab Then Throw New ArgumentException("An explicitly configured laboratory service is required.")
        If serviceLabEnabled AndAlso serviceLabContext.MedicalServiceID <> context.MedicalServiceID Then Throw New InvalidOperationException("A result window cannot switch service identity.")
        serviceLabEnabled = True
        serviceLabContext = context
        serviceLabConnection = cs
        serviceLabReadOnly = serviceLabReadOnly OrElse readOnlyMode
    End Sub

    ''' <summary>
    ''' Re-reads the context from the database and throws if the visit, patient or invoice changed
    ''' or the service is no longer a lab. The exception reaches the caller, and the Finally block
    ''' still clears bindingServiceLab.
    ''' </summary>
    Private Sub LoadServiceLab()
        bindingServiceLab = True
        Try
            Dim context = MedicalServiceExecutionService.LoadContext(serviceLabConnection, serviceLabContext.MedicalServiceID, MedicalClinicalSql.UserNo())
            If context.EiadaNo <> serviceLabContext.EiadaNo OrElse context.SickNo <> serviceLabContext.SickNo OrElse context.FatoraID <> serviceLabContext.FatoraID OrElse Not context.IsLab Then Throw New InvalidOperationException("Service context changed. Reopen from the department inbox.")
            serviceLabContext = context
            LabDt = New DataTable("ServiceLabResult")
            LabDt.Columns.Add("MedicalServiceID", GetType(Guid))
            LabDt.Columns.Add("ItemID", GetType(Int64))
            LabDt.Columns.Add("ItemName", GetType(String))
            LabDt.Columns.Add("LabMahlolNo", GetType(Int64))
            LabDt.Columns.Add("LabResult", GetType(String))
            ' A LabMahlolNo of zero or below is stored as DBNull. For example, 0 becomes DBNull,
            ' so SaveServiceLab later sends Nothing for it.
            LabDt.Rows.Add(context.MedicalServiceID, context.ItemID, context.ItemName, If(context.LabMahlolNo > 0, CType(context.LabMahlolNo, Object), DBNull.Value), context.LabResult)
            GridControl2.DataSource = LabDt
            SidePanel1.Visible = False
            SideTop.Visible = False
            ServiceResultHeader.Visible = True
            ServiceResultHeader.Text = context.SickName & " | رقم الملف: " & context.SickNo.ToString() & " | الطلب: " & context.FatoraID.ToString() & Environment.NewLine & context.EiadaName & " | " & context.DocName & " | " & context.ItemName
            BtnPrint_wait_list.Visible = False
            BtnNew.Visible = False
            btn_sick_fatora.Visible = False
            btn_kashf_hesab.Visible = False
            btn_visit_doc_count.Visible = False
            ' Editing needs both the loaded context and the form's own flag to allow it.
            BtnSave.Enabled = Not context.IsReadOnly AndAlso Not serviceLabReadOnly
            GridView2.OptionsBehavior.Editable = Not context.IsReadOnly AndAlso Not serviceLabReadOnly
            ' Only ItemName and LabResult stay visible, only LabResult is editable, and
            ' AllowShowHide is off so hidden columns cannot be brought back.
            For Each c As DevExpress.XtraGrid.Columns.GridColumn In GridView2.Columns
                c.Visible = c.FieldName = "ItemName" OrElse c.FieldName = "LabResult"
                c.OptionsColumn.ShowInCustomizationForm = c.Visible
                c.OptionsColumn.AllowShowHide = False
                c.OptionsColumn.AllowEdit = c.FieldName = "LabResult"
            Next
            colLabResult.Caption = "Result"
            colItemName.Caption = "Service"
            GridControl2.RightToLeft = System.Windows.Forms.RightToLeft.No
            SickNo.Text = context.SickNo.ToString()
            SickName.Text = context.SickName
            FatoraID.Text = context.FatoraID.ToString()
            Me.Text = "نتيجة المختبر - " & context.SickName
            ' Freshly loaded data counts as unchanged.
            serviceLabDirty = False
        Finally
            bindingServiceLab = False
        End Try
    End Sub

    Private Sub SaveServiceLab()
        If serviceLabReadOnly Then Return
        Try
            ' Commits any value still in the active editor into LabDt before the row is read.
            GridView2.PostEditor()
            GridView2.UpdateCurrentRow()
            ' Refuses to save if the table does not hold exactly the one bound row, or if that
            ' row's service ID differs from the context.
            If LabDt.Rows.Count <> 1 Then Throw New InvalidOperationException("Exactly one saved laboratory service is required.")
            Dim row = LabDt.Rows(0)
            If CType(row("MedicalServiceID"), Guid) <> serviceLabContext.MedicalServiceID Then Throw New InvalidOperationException("Service identity does not match.")
            Dim mahlol As System.Nullable(Of Long) = Nothing
            If Not row.IsNull("LabMahlolNo") Then mahlol = Convert.ToInt64(row("LabMahlolNo"))
            ' Documentation is passed through unchanged, and the returned context replaces the
            ' stored one.
            serviceLabContext = MedicalServiceExecutionService.SaveDocumentation(serviceLabContext, serviceLabContext.Documentation, Convert.ToString(row("LabResult")), mahlol, MedicalClinicalSql.UserNo())
            serviceResultSavedValue = True
            serviceLabDirty = False
            ' Reloading checks the identity again and rebinds the saved values.
            LoadServiceLab()
            XtraMessageBox.Show(Me, "تم حفظ النتيجة دون تغيير حالة إنجاز الخدمة", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            FrmVelratoErrorDetails.ShowFailure(ex.Message, ex, "FrmLabResult.SaveServiceLab", Me)
        End Try
    End Sub

    Private Sub ServiceLabCellChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.CellValueChangedEventArgs) Handles GridView2.CellValueChanged
        ' Changes made while LoadServiceLab binds the grid are ignored.
        If serviceLabEnabled AndAlso Not bindingServiceLab Then serviceLabDirty = True
    End Sub

    Private Sub ServiceLabClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Not serviceLabEnabled Then Return
        ' Posting the editor first lets a pending edit mark the result dirty before the check. Any
        ' answer other than Yes cancels the close.
        GridView2.PostEditor()
        If serviceLabDirty AndAlso XtraMessageBox.Show("توجد نتيجة غير محفوظة. هل تريد تجاهلها؟", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> DialogResult.Yes Then e.Cancel = True
    End Sub

    Private Sub OpenSelectedPatientResult(sender As Object, e As EventArgs) Handles Me.Shown
        ' Runs only in legacy mode with both preselected numbers positive.
        If serviceLabEnabled OrElse SelectedFatoraID <= 0 OrElse SelectedSickNo <= 0 Then Return
        ' Proceeds only if a non-deleted visit row matches both the invoice and the patient.
        If OBJ.CheckRecordExsist("SELECT FatoraID FROM TblKhedma WHERE ISNULL(Del,0)<>1 AND FatoraID=" & SelectedFatoraID & " AND SickNo=" & SelectedSickNo) Then
            SickNo.Text = SelectedSickNo.ToString()
            FatoraID.Text = SelectedFatoraID.ToString()
            ' Reuses the invoice key handler with Nothing for the sender and event arguments.
            FatoraID_KeyDown(Nothing, Nothing)
            ' Locks every control that could edit, create or print, after the invoice has loaded.
            If LegacyArchiveReadOnly Then
                BtnSave.Enabled = False
                BtnNew.Visible = False
                btn_sick_fatora.Visible = False
                btn_kashf_hesab.Visible = False
                btn_visit_doc_count.Visible = False
                BtnPrint_wait_list.Visible = False
                SickNo.Properties.ReadOnly = True
                FatoraID.Enabled = False
                GridView2.OptionsBehavior.Editable = False
                Me.Text = "نتائج مختبر سابقة - للقراءة فقط"
            End If
        End If
    End Sub

    Sub FillGrid()
        ' Service mode never shows the visit list.
        If serviceLabEnabled Then Return
        Try
            ' A doctor number of zero clears the grid instead of querying.
            If OBJ.ToDec(DocNo.Text, Nothing) = 0 Then
                GridControl1.DataSource = Nothing
                Return
            End If
            Dim StrVisitFatra = ""
            ' Index 0 applies no visit-period filter; apostrophes are doubled so the text stays
            ' inside the SQL literal.
            If VisitFatra.SelectedIndex > 0 Then
                StrVisitFatra = " AND VisitFatra=N'" & VisitFatra.Text.Trim.Replace("'", "''") & "' "
            End If

            ' Lists one doctor's non-deleted visits at one clinic on the chosen day, in IDNumber
            ' order, looking up the newest non-deleted patient name.
            Dim strSql = "SELECT HajezNo=0, FatoraID, a.SickNo, (SELECT TOP(1) SickName FROM TblSick WHERE SickNo=a.SickNo AND ISNULL(Del,0)<>1) AS SickName, VisitType, VisitDon, SaveDate FROM TblKhedma a WHERE EiadaNo=" & OBJ.ToDec(EiadaNo.Text, Nothing) & " AND DocNo=" & OBJ.ToDec(DocNo.Text, Nothing) & " AND SaveDate='" & Format(CDate(SaveDate.EditValue), "yyyy-MM-dd") & "' " & StrVisitFatra & " AND ISNULL(Del,0)<>1 ORDER BY IDNumber"
            Dim dt As DataTable = OBJ.GetDataTable(strSql)

            WaitdDt = dt.Copy()
            GridControl1.DataSource = WaitdDt

            ' With both switches on, every row stays; with neither on, the grid is cleared. The
            ' waiting filter removes rows whose done column shows "1", and the done filter removes
            ' rows where it is null or "0".
            If ch_show_wait_list.IsOn And ch_show_lab_don_list.IsOn Then
                GridControl1.DataSource = WaitdDt
            ElseIf ch_show_wait_list.IsOn Then
                ' Deleting from the last row down keeps unvisited indexes valid. For example, with
                ' rows 0 to 2 all done, rows 2, 1 and 0 are removed in that order.
                For I = GridView1.RowCount - 1 To 0 Step -1
                    If Not IsDBNull(GridView1.GetRowCellDisplayText(I, G_visit_don)) AndAlso GridView1.GetRowCellDisplayText(I, G_visit_don) = "1" Then
                        GridView1.DeleteRow(I)
                    End If
                Next
            ElseIf ch_show_lab_don_list.IsOn Then
                For I = GridView1.RowCount - 1 To 0 Step -1
                    If IsDBNull(GridView1.GetRowCellValue(I, G_visit_don)) OrElse GridView1.GetRowCellDisplayText(I, G_visit_don) = "0" Then
                        GridView1.DeleteRow(I)
                    End If
                Next
            Else
                GridControl1.DataSource = Nothing
            End If

        Catch ex As Exception
            ' Failures are reported as warnings, and the grid keeps whatever source it had at that
            ' point.
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.", ex, "FrmLabResult.FillGrid", Me, ex.Message, MessageBoxIcon.Warning, "")
        End Try
    End Sub
End Class
