' Auto-maps analyzer result codes for the current instrument and deletes single code mappings.
' Both auto-map paths follow the same steps. They build a plan off the UI thread and stop if the
' device has sent no results or nothing would change. Otherwise they ask for confirmation, apply
' through a write helper, reload the codes grid and reprocess recent results. Connection string,
' user and instrument id are copied into locals before each await, and IsLive guards every resume
' point.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraLayout
Imports System.Data
Imports System.Data.SqlClient
Imports DevExpress.Utils
Imports Newtonsoft.Json.Linq
Imports System.Globalization
Imports System.ServiceProcess
Imports DevExpress.XtraWizard
Imports DevExpress.XtraRichEdit.Layout
Imports System.Drawing.Drawing2D
Imports DevExpress.XtraEditors.Repository
Imports System.Net.Sockets
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraBars.Controls
Imports DevExpress.XtraEditors.TextEditController
Imports System.Security.Authentication.ExtendedProtection.ChannelBinding
Imports System.Drawing.Printing
Imports MicrovisionDevices
Imports Newtonsoft.Json
Imports Microsoft.WindowsAPICodePack
Imports Microsoft.WindowsAPICodePack.Dialogs
Imports System.Windows
Imports System
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports DevExpress.Pdf.Native.BouncyCastle.Asn1
Imports System.Drawing.Imaging
Imports System.Security.Cryptography
Imports DevExpress.DashboardCommon.ViewModel
Imports DevExpress.XtraReports.Native.PrintResults
Imports System.Threading.Tasks
Imports DevExpress.XtraReports.UserDesigner
Imports ZaldaTor.Core
Imports DevExpress.XtraReports.UI.PivotGrid
Imports TelvaBex.ResultEngine
Imports DevExpress.PivotGrid.DrillDownDataSource
Imports DevExpress.DataProcessing
Imports TelvaBex.DbResult
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.XtraCharts
Imports DevExpress.XtraRichEdit.Model

Partial Public Class FrmLabDeviceCenter
    Inherits XtraForm

    ''' <summary>
    ''' The hematology path needs a device template, so a selector value of zero or less throws
    ''' ArgumentException to the caller instead of setting a status.
    ''' </summary>
    Private Async Function HematologyAutoMapAsync() As Task
        Dim deviceTemplateId As Long = EditorId(DeviceTemplateSelector)
        If deviceTemplateId <= 0 Then Throw New ArgumentException("اختر «قالب الجهاز» (مثل CBC) أولاً.")

        Dim connectionString = Me.ConnectionString
        Dim user = Me.CurrentUser
        Dim instrumentId As Integer = Me.InstrumentID
        SetStatus("جارٍ تحضير الربط التلقائي…", False)
        ' The lambda uses the captured locals, not form properties, so the background work sees
        ' the values from when the user started.
        Dim plan = Await Task.Run(Function() LabDeviceConfigurationService.PlanAutoMap(connectionString, user, instrumentId, deviceTemplateId))

        ' The form may have closed during the await, so nothing touches controls unless it is
        ' still live.
        If Not IsLive() Then Exit Function
        If plan.Lines.Count = 0 Then
            SetStatus("لم يرسل الجهاز أي نتيجة بعد؛ شغّل عينة أولًا ثم «ربط تلقائي». " & plan.Summary(), False)
            Exit Function
        End If

        ' A line counts as a change only if its action is not "Keep" and it is not already mapped.
        ' For example, two Keep lines and one already-mapped Add give zero changes, so only a
        ' status is shown.
        If plan.Lines.Where(Function(line) line.Action <> "Keep" AndAlso Not line.AlreadyMapped).Count = 0 Then
            SetStatus("لا تغيير: أكواد الجهاز مربوطة بقالب «" & plan.TemplateTitle & "» كما يجب. " & plan.Summary(), False)
            Exit Function
        End If

        ' Button2 makes No the default, so pressing Enter cancels the write.
        Dim confirm = XtraMessageBox.Show(Me,
            AutoMapText(plan),
            "ربط تلقائي | " & plan.TemplateTitle, MessageBoxButtons.YesNo,
            MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
        If confirm <> DialogResult.Yes Then Exit Function

        ' The apply call gets the same inputs as the plan call, not the confirmed plan object.
        Dim applied = Await RunWriteResultAsync(Function() LabDeviceConfigurationService.ApplyAutoMap(
                                                                connectionString, user, instrumentId, deviceTemplateId))
        ' If the instrument changed while the write ran, StillSameInstrument gets the applied
        ' summary and the reload for the new instrument is skipped.
        If Not IsLive() OrElse Not StillSameInstrument(instrumentId, applied.Summary()) Then Exit Function

        Await LoadCodesAsync(False, False)
        SetCodesBusy(False)
        SetStatus("تم الربط التلقائي على «" & applied.TemplateTitle & "»: " & applied.Summary(), False)
        Await ReprocessRecent(True)
    End Function

    ''' <summary>
    ''' Chemistry needs no device template; the analyzer family title only labels the dialogs and
    ''' status text.
    ''' </summary>
    Private Async Function ChemistryAutoMapAsync() As Task
        Dim connectionString = Me.ConnectionString
        Dim user = Me.CurrentUser
        Dim instrumentId As Integer = Me.InstrumentID
        Dim famTitle = LabAnalyzerFamily.Title(family)
        SetStatus("جارٍ تحضير الربط التلقائي لجهاز " & famTitle & "…", False)
        Dim plan = Await Task.Run(Function() LabDeviceConfigurationService.PlanChemistryAutoMap(connectionString, user, instrumentId))

        If Not IsLive() Then Exit Function
        If plan.Lines.Count = 0 Then
            SetStatus("لم يرسل الجهاز أي نتيجة بعد؛ شغّل عينة أولًا ثم «ربط تلقائي».", False)
            Exit Function
        End If

        ' Here a change is any line that writes or disables. When there are none, the plan is
        ' still shown in an information box before exiting.
        If plan.Lines.Where(Function(line) line.IsWrite OrElse line.Action = "Disable").Count = 0 Then
            XtraMessageBox.Show(Me, ChemistryAutoMapText(plan, False),
                                "ربط تلقائي | " & famTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
            SetStatus("لا تغيير يحفظه الربط التلقائي: " & plan.Summary(), False)
            Exit Function
        End If

        Dim confirm = XtraMessageBox.Show(Me, ChemistryAutoMapText(plan, True),
                                          "ربط تلقائي | " & famTitle, MessageBoxButtons.YesNo,
                                          MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
        If confirm <> DialogResult.Yes Then Exit Function

        Dim applied = Await RunWriteResultAsync(Function() LabDeviceConfigurationService.ApplyChemistryAutoMap(connectionString, user, instrumentId))
        If Not IsLive() OrElse Not StillSameInstrument(instrumentId, applied.Summary()) Then Exit Function

        Await LoadCodesAsync(False, False)
        SetCodesBusy(False)
        SetStatus("تم الربط التلقائي لجهاز " & famTitle & ": " & applied.Summary(), False)
        Await ReprocessRecent(True)
    End Function

    Private Async Sub DeleteCodeClicked(sender As Object, e As EventArgs) Handles BtnDeleteCode.Click
        Dim row = CType(CodeView, GridView).GetFocusedDataRow()
        If row Is Nothing Then Exit Sub
        Try
            Dim deviceCodeId As Long = Convert.ToInt64(row("IDNumber"), CultureInfo.InvariantCulture)
            ' A zero or negative IDNumber marks a row never saved, so it leaves only the local
            ' table, with no confirmation or database call.
            If deviceCodeId <= 0 Then codes.Rows.Remove(row) : Exit Sub
            If XtraMessageBox.Show(Me, "حذف تعيين الكود " & Convert.ToString(row("DeviceCode"), CultureInfo.CurrentCulture) & "؟ القيم المحفوظة سابقًا لا تتغير.",
                                   "أكواد الجهاز", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub

            Dim connectionString = Me.ConnectionString
            Dim user = Me.CurrentUser
            BtnDeleteCode.Enabled = False
            SetCodesBusy(True)
            Await RunWriteAsync(Sub() LabDeviceConfigurationService.DeleteCodeMap(connectionString, user, deviceCodeId))
            If Not IsLive() Then Exit Sub

            codes.Rows.Remove(row)
            ' With other unsaved edits pending, the grid is not reloaded so those edits survive;
            ' codesStale records that it no longer matches the database.
            If HasPendingCodeEdits() Then
                codesStale = True
                SetStatus("حُذف سطر التعيين. احفظ بقية التعديلات ثم «تحديث» (F5).", False)
            Else
                Await LoadCodesAsync(True, False)
                SetStatus("حُذف سطر التعيين.", False)
            End If

        Catch ex As Exception
            ' The message goes to the status bar as an error, and only if the form is still open.
            If IsLive() Then SetStatus(ex.Message, True)
        Finally
            ' Finally also runs after the early Exit Sub paths, so the busy flag and button state
            ' are reset even when the user answers No.
            If IsLive() Then SetCodesBusy(False) : BtnDeleteCode.Enabled = canConfigure
        End Try
    End Sub

End Class
