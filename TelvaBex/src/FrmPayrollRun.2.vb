' Prepares the payroll run form when it loads. It installs save-status callbacks, checks access
' and the payroll schema, fills the month and group lists, defaults the period to the current
' month, lists the runs and attaches the classification editor. The editor's identity follows the
' current view and run id, so the runs view reports id 0 and hides the editor. The lines view with
' a saved run loads that run's stored level. Loading returns early if the access check fails and
' closes the form if the schema is not ready.
Imports DevExpress.Data.Filtering
Imports DevExpress.LookAndFeel
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports System.Drawing.Printing
Imports DevExpress.XtraRichEdit
Imports DevExpress.XtraReports.UI
Imports Telegram.Bot.Args

Imports Telegram.Bot
Imports Telegram.Bot.Types.Enums
Imports System.Globalization
Imports System.Media
Imports System.Text.Json
Imports System.Web.Script.Serialization
Imports System.Net.Http
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public Class FrmPayrollRun
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub FrmPayrollRun_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' These callbacks are set before the access and schema checks, so they exist even if
        ' loading stops early; the identity stays empty until a run with a positive id is current.
        SaveStatus.RecordIdentity = Function()
            Return If(_currentRunId > 0,
                        _currentRunId.ToString(Globalization.CultureInfo.InvariantCulture),
                        "")
        End Function
        SaveStatus.ExternalUnsavedChanges = Function()
            Return _hasUnsavedDraftChanges
        End Function
        ' A failed access check only returns, leaving the form open, unlike the schema failure
        ' below.
        If Not CheckPayrollFormAccess() Then
            Return
        End If
        If Not SilaPayrollService.EnsurePayrollSchemaReady(True) Then
            Me.Close()
            Return
        End If
        FillMonthList()
        FillPayrollGroupList("")
        Dim today = Date.Today
        ' The year editor gets January 1 of the current year, and the month combo gets the month
        ' number as invariant digits, e.g. month 3 gives "3".
        PayrollYear.EditValue = New Date(today.Year, 1, 1)
        FendaTraedAssetUiSupport.SetComboValue(
            PayrollMonth,
            today.Month.ToString(Globalization.CultureInfo.InvariantCulture))
        ' This runs after both year and month are set, so it sees these defaults.
        ApplyMonthPeriod()
        RunNote.Text = ""
        ApplyScreenMiddleCenter(Me)
        ShowRuns()

        ' Wire the header classification editor. The identity reader
        ' follows the active view and the current run id, so the
        ' correct record is picked up across view switches.
        VelratoDocumentClassificationBinding.Attach(
            Me,
            ClassificationEditor,
            Function() New VelratoDocumentClassificationIdentity("payroll",
                If(CurrentView = ViewLines, _currentRunId, 0), 0),
            Function() "",
            Sub(stored) LoadClassificationForView(),
            New Control() {RunNote, GroupControlLines, ClassificationEditor.DocumentClassification})
    End Sub

    Private Sub LoadClassificationForView()
        Dim lvl As SilaDocumentClassificationLevel = SilaDocumentClassificationLevel.Normal
        ' The level stays Normal on the runs view or when no run is loaded (id 0), and is read
        ' from TblPayrollRun only for a saved run on the lines view.
        If CurrentView = ViewLines AndAlso _currentRunId <> 0 Then
            lvl = VelratoDocumentClassificationFamilies.ReadLevel(
                "TblPayrollRun", "PayrollRunID", _currentRunId)
        End If
        ClassificationEditor.Level = lvl
        ' This method only ever hides the editor; nothing here makes it visible again.
        If CurrentView = ViewRuns Then
            ClassificationEditor.Visible = False
        End If
    End Sub

End Class
