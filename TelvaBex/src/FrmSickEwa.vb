' The partial form handles a hospital admission file. Function-key shortcuts click command buttons
' only while each target button is visible and enabled, and Escape closes the form. Permission
' checks hide command buttons and the nursing tab. The nursing tab reloads the admission's notes
' whenever it is selected, with the admission number taken from the EnterNo text box.
' nursingLoadedFor records the number last loaded. Adding a note opens a modal dialog, then forces
' a reload and writes a user-history entry.
Imports System.Globalization

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmSickEwa
    Inherits DevExpress.XtraEditors.XtraForm

    Public Property SelectedEnterNo As Long = 0
    Public Property InitialEiadaNo As Long = 0

    Private draftSnapshot As String = ""
    ''' <summary>
    ''' Holds the admission number whose notes were last bound to the grid. The start value of -1
    ''' differs from every number the tab can compute, including 0, so the first non-forced refresh
    ''' always loads.
    ''' </summary>
    Private nursingLoadedFor As Long = -1

    Private components As System.ComponentModel.IContainer

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As Windows.Forms.Panel
    Friend WithEvents EditorsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Editors As Windows.Forms.TableLayoutPanel
    Friend WithEvents PatientCell As Windows.Forms.TableLayoutPanel
    Friend WithEvents SickNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SickName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnSearchSick As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SickNoLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SickNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents EiadaTypeNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EiadaTypeName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents EiadaNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EiadaName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DocNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DocName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ItemNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents BedNoLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents bed_no As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents AlqesmLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents alqesm_name As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents EnterDateLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents enter_date As DevExpress.XtraEditors.DateEdit
    Friend WithEvents EnterTimeLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txt_enter_time As DevExpress.XtraEditors.TimeEdit
    Friend WithEvents NoteLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnNursingNote As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrintFile As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents NursingHint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents NursingGrid As DevExpress.XtraGrid.GridControl
    Friend WithEvents NursingView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents N_At As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents N_Nurse As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents N_BP As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents N_Pulse As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents N_Temp As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents N_Resp As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents N_O2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents N_Text As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents NursingMemo As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit

    Private Skip_Event As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>سكربتات ConfigForm قد تُخفي الأزرار؛ لا نسمح الاختصارات بتجاوز الصلاحيات.</summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Windows.Forms.Message, keyData As Windows.Forms.Keys) As Boolean
        ' Shortcuts apply only while the Commands container is visible. Each listed key returns
        ' True even when its button is hidden or disabled, so the key is consumed rather than
        ' passed on to the focused control.
        If Commands.Visible Then
            Select Case keyData
                Case Keys.F10
                    If BtnSave.Visible AndAlso BtnSave.Enabled Then BtnSave.PerformClick()
                    Return True
                Case Keys.F11
                    If BtnDelete.Visible AndAlso BtnDelete.Enabled Then BtnDelete.PerformClick()
                    Return True
                Case Keys.F1
                    If BtnNew.Visible AndAlso BtnNew.Enabled Then BtnNew.PerformClick()
                    Return True
                Case Keys.F12
                    If BtnPrint.Visible AndAlso BtnPrint.Enabled Then BtnPrint.PerformClick()
                    Return True
                Case Keys.F6
                    If btn_file_exit.Visible AndAlso btn_file_exit.Enabled Then btn_file_exit.PerformClick()
                    Return True
                Case Keys.F3
                    ' F3 checks the search button's own visibility, which is also false while the
                    ' editors group that holds it is hidden.
                    If BtnSearchSick.Visible AndAlso BtnSearchSick.Enabled Then BtnSearchSick.PerformClick()
                    Return True
            End Select
        End If
        ' Escape closes the form whether or not Commands is visible, and before any other
        ' handling.
        If keyData = Keys.Escape Then
            Close()
            Return True
        End If
        ' Every key not consumed above goes through the base form's normal processing.
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub ApplyCommandPermissions()
        ' One permission drives both invoice buttons, so those two are always shown or hidden
        ' together.
        Dim hospital = HospitalAdmissionUi.HasPermission("BarHospitalKhedma")
        btn_sick_fatora.Visible = hospital
        btn_bad_fatora.Visible = hospital
        btn_esal_qabd.Visible = HospitalAdmissionUi.HasPermission("BarEsalQabd")
        btn_alamalyat.Visible = HospitalAdmissionUi.HasPermission("BarHospitalAmalyaHaraka")
        ' قاعدة شعار زر التمريض: إخفاء التبويب لمن لا صلاحية له، لا تعطيله.
        TabNursing.PageVisible = HospitalAdmissionUi.HasPermission("BarHospitalNursing")
    End Sub

#Region "تبويب التمريض — عرض للقراءة فقط (الملاحظة لا تُعدَّل بعد حفظها: التصحيح ملاحظة جديدة)"

    Private Sub FileTabs_SelectedPageChanged(sender As Object, e As DevExpress.XtraTab.TabPageChangedEventArgs) _
            Handles FileTabs.SelectedPageChanged
        ' Every page change requests a forced reload. RefreshNursingTab ignores the call unless
        ' the nursing page is the one now selected, so returning to the tab always re-queries.
        RefreshNursingTab(True)
    End Sub

    ''' <summary>يحمّل ملاحظات التمريض لملف الدخول الحالي عند فتح التبويب.</summary>
    Private Sub RefreshNursingTab(Optional force As Boolean = False)
        ' The FileTabs null check guards against the event firing before the tab control exists.
        If FileTabs Is Nothing OrElse FileTabs.SelectedTabPage IsNot TabNursing Then Exit Sub
        ' A value of 0 or less means the admission has not been saved yet, and no notes are
        ' queried for it.
        Dim EnterNoVal As Long = CLng(OBJ.ToDec(EnterNo.Text, Nothing))
        ' The buttons are updated before the cache check, so their enabled state follows the
        ' current number even when no reload happens.
        BtnNursingNote.Enabled = EnterNoVal > 0
        BtnPrintFile.Enabled = EnterNoVal > 0
        ' With force off, the tab reloads only when the number has changed. For example, if
        ' nursingLoadedFor is 15 and the text still gives 15, the sub exits; if it gives 16, the
        ' notes reload.
        If Not (force OrElse EnterNoVal <> nursingLoadedFor) Then Exit Sub
        ' The number is stored before loading. If the load then fails, a non-forced refresh will
        ' not retry until the number changes.
        nursingLoadedFor = EnterNoVal
        If EnterNoVal <= 0 Then
            ' The grid is still bound to the service's result for 0, so no earlier admission's
            ' rows remain on screen.
            NursingGrid.DataSource = VelratoNursingNoteService.ListNotes(0)
            NursingHint.Text = "احفظ ملف الدخول أولًا لتظهر ملاحظات التمريض."
            Exit Sub
        End If
        Try
            Dim notes = VelratoNursingNoteService.ListNotes(EnterNoVal)
            NursingGrid.DataSource = notes
            ' The hint reports the row count of the table just bound, or an empty-state message
            ' when the count is zero.
            NursingHint.Text = If(notes.Rows.Count = 0,
                "لا توجد ملاحظات تمريض لهذا الدخول بعد.",
                "عدد الملاحظات: " & notes.Rows.Count.ToString(CultureInfo.CurrentCulture) & " — للقراءة، والجديدة من «ملاحظة تمريض».")
        Catch ex As Exception
            ' Failures show in the hint label instead of throwing, so the tab stays usable. The
            ' grid is cleared so no earlier admission's notes stay in view.
            NursingGrid.DataSource = Nothing
            NursingHint.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmSickEwa.RefreshNursingTab", "تعذر تحميل ملاحظات التمريض: " & ex.Message)
        End Try
    End Sub

    ''' <summary>يفتح نافذة ملاحظة تمريض جديدة لملف الدخول؛ الملاحظة لا تُعدَّل بعد الحفظ (التصحيح ملاحظة جديدة).</summary>
    Private Sub BtnNursingNote_Click(sender As Object, e As EventArgs) Handles BtnNursingNote.Click
        ' The guard is repeated here because the button's enabled state is only refreshed while
        ' the nursing tab is open.
        Dim EnterNoVal As Long = CLng(OBJ.ToDec(EnterNo.Text, Nothing))
        If EnterNoVal <= 0 Then
            StatusLabel.Text = "احفظ ملف الدخول أولًا (F10) ثم أضف ملاحظة التمريض."
            Exit Sub
        End If
        Try
            ' The table check runs before the dialog opens, so a note cannot be started against a
            ' missing table.
            If Not VelratoNursingNoteService.TableExists() Then
                StatusLabel.Text = "جدول ملاحظات التمريض غير جاهز؛ أغلق البرنامج وأعد تسجيل الدخول ليُطبَّق التحديث تلقائيًا."
                Exit Sub
            End If
            Using dlg As New FrmNursingNote()
                dlg.EnterNo = EnterNoVal
                ' The patient number is read from the form's text with the same conversion used
                ' for the admission number.
                dlg.SickNo = CLng(OBJ.ToDec(SickNo.Text, Nothing))
                dlg.PatientTitle = "المريض: " & SickName.Text.Trim()
                VelratoFormPlacement.CenterOnOwner(dlg, Me, False)
                dlg.ShowDialog(Me)
                ' The grid and history change only when the dialog reports a save; a cancelled
                ' dialog leaves everything as it was.
                If dlg.Saved Then
                    ' A forced reload is needed because the admission number has not changed, and
                    ' the cache check would otherwise skip the new note.
                    RefreshNursingTab(True)
                    StatusLabel.Text = "سُجّلت ملاحظة التمريض باسمك؛ الملاحظة لا تُعدَّل والتصحيح ملاحظة جديدة."
                    ' History logging failures are swallowed, so an already saved note is never
                    ' reported as a failure.
                    Try
                        TelvaBexModule.SetUserHistory(0, EnterNoVal, "ملف الدخول", "إضافة ملاحظة تمريض لملف الدخول رقم [ " & EnterNoVal & " ] عند الساعة: " & Now & " ")
                    Catch
                    End Try
                End If
            End Using
        Catch ex As Exception
            ' This catch covers the table check, the dialog and the refresh, and shows the error
            ' in the status label instead of throwing.
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmSickEwa.BtnNursingNote_Click", "تعذر فتح ملاحظة التمريض: " & ex.Message)
        End Try
    End Sub

#End Region

End Class
