' Runs a year-end closing and loads journal entry lines into a quick-entry grid. The legacy
' closing handler checks setup and four closing accounts, recomputes leaf account balances, and
' copies each nonzero balance into opening columns. It then saves a closing entry, runs three
' closing steps and asks for the new year's start date. The async loader reads an entry's lines
' off the UI thread and retries once. It hands the lines, or the failure, to a UI publisher along
' with a version taken from a shared counter that each call increments.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports System.Linq
Imports System.Collections.Generic
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.Utils.Menu
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports System.Threading.Tasks
Imports DevExpress.Utils

Partial Public Class FrmQaidMaly
    Inherits DevExpress.XtraEditors.XtraForm

    <Obsolete("المسار القديم محفوظ للرجوع البرمجي فقط. استخدم SilaFiscalYearClosingService.")>
    Private Async Sub BtnFinalQaid_Legacy(sender As Object, e As EventArgs)
        ' OrElse short-circuits, so when TreeType is not 2 the handler returns silently without
        ' showing the confirmation.
        If OBJ.ToDec(ProgDr("TreeType"), Nothing) <> 2 OrElse XtraMessageBox.Show("هل تريد قفل رصيد أخر المدة للحسابات على حسب العملة ومركز التكلفة ؟", "رسـالة", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) <> Windows.Forms.DialogResult.Yes Then
            Return
        End If
        ' Each of the four lookups finds an account by exact name. A result that converts to 0
        ' counts as missing and stops the run before any data changes.
        If OBJ.ToDec(OBJ.GetValue("SELECT TreeID FROM TblTree WHERE TreeName=N'متاجرة'", "TreeID"), Nothing) = 0 Then
            XtraMessageBox.Show("حساب  المتاجرة  غير موجود في دليل الحسابات تحت الحسابات الختامية", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        If OBJ.ToDec(OBJ.GetValue("SELECT TreeID FROM TblTree WHERE TreeName=N'مجمل الدخل'", "TreeID"), Nothing) = 0 Then
            XtraMessageBox.Show("حساب  مجمل الدخل  غير موجود في دليل الحسابات تحت الحسابات الختامية", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        If OBJ.ToDec(OBJ.GetValue("SELECT TreeID FROM TblTree WHERE TreeName=N'أرباح وخسائر'", "TreeID"), Nothing) = 0 Then
            XtraMessageBox.Show("حساب  الأرباح وخسائر  غير موجود في دليل الحسابات تحت الحسابات الختامية", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        If OBJ.ToDec(OBJ.GetValue("SELECT TreeID FROM TblTree WHERE TreeName=N'ميزانية'", "TreeID"), Nothing) = 0 Then
            XtraMessageBox.Show("حساب  الميزانية  غير موجود في دليل الحسابات تحت الحسابات الختامية", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        ' A failure to show the wait form is ignored so that the closing still runs.
        Try
            DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm()
        Catch
        End Try

        ' The inventory refresh is offered only when TreeJardType is 0.
        If ProgDr("TreeJardType") = 0 AndAlso XtraMessageBox.Show("هل تـريـد تحـديث قيـمة المـخزون أولاً ؟", "تأكيد تحديث قيمة المخزون", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button3) = Windows.Forms.DialogResult.Yes Then FrmItem.RefreshItemMelsavel(0)

        ' Leaf accounts are those whose TreeID never appears as a TreeParentID. Each is recomputed
        ' in turn, awaited one at a time, so balances are current before TblTreeMelsavel is read.
        Dim dt As DataTable = OBJ.GetDataTable("SELECT TreeID FROM TblTree WHERE TreeID NOT IN (SELECT TreeParentID FROM TblTree)")
        For i = 0 To dt.Rows.Count - 1
            Await SetTreeMelsavel_Async(dt.Rows(i)("TreeID"))
        Next


        ' Acts as a gate. If no currency and cost-center balance is nonzero, the user is told and
        ' the handler exits after closing the wait form.
        Dim Sql As String = "SELECT a.TreeID, a.TreeType, b.CurrID, b.TreeCostID, b.TreeCurrMelsavel, b.AvgCurrSarf FROM TblTree a JOIN TblTreeMelsavel b ON a.TreeID=b.TreeID WHERE TreeCurrMelsavel<>0 ORDER BY b.TreeCurrMelsavel DESC"
        Dim dt2 As DataTable = OBJ.GetDataTable(Sql)
        If IsNothing(dt2) OrElse dt2.Rows.Count = 0 Then
            XtraMessageBox.Show("لا يوجد أرصدة لجلبهـا", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Try
                DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
            Catch
            End Try
            Exit Sub
        End If
        ' A positive balance moves to MelsavelFirstMa and a negative one to MelsavelFirstDa, keeping its
        ' sign: 500 gives Ma=500, Da=0; -300 gives Ma=0, Da=-300. Zero balances are left
        ' untouched.
        ERR += OBJ.SqlCommand("
    UPDATE TblTree SET MelsavelFirstMa=TreeMelsavel, MelsavelFirstDa=0 WHERE TreeMelsavel>0
    UPDATE TblTree SET MelsavelFirstMa=0, MelsavelFirstDa=TreeMelsavel WHERE TreeMelsavel<0
    ", False)

        ' The closing steps run only when SaveQaidID succeeds, and in this order: trading, then
        ' income, then balance sheet. The new entry is then logged to user history and reloaded
        ' into the form.
        If SaveQaidID("MelsavelLast", "") Then
            QaidLastMotajara()
            QaidLastArbah()
            QaidLastMezanya()
            TelvaBexModule.SetUserHistory(DocumentType_Sheet, CType(OBJ.ToDec(QaidMalyID.Text, Nothing), Long), "إنشاء قيد ختامي", "إنشاء قيد ختامي " & " عند الساعة: " & " " & System.DateTime.Now & "  ")
            QaidID_KeyDown(Nothing, Nothing, False)

            ' The wait form is closed before the remaining steps, which show dialogs.
            Try
                DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
            Catch
            End Try

            BtnSetAsDon_Click(Nothing, Nothing)


            Dim xtr As New XtraInputBoxArgs
            xtr.Caption = "الرجاء إدخال تاريخ بداية العام المالي"
            xtr.Prompt = "تاريخ بداية العام المالي"
            xtr.DefaultButtonIndex = 0

            Dim DatEdit As New DateEdit()
            DatEdit.Properties.CalendarView = DevExpress.XtraEditors.Repository.CalendarView.Vista
            DatEdit.Properties.Mask.EditMask = SysDateFormat
            xtr.Editor = DatEdit

            ' The suggested start date is three days after today.
            xtr.DefaultResponse = DateTime.Now.Date.AddDays(3)

            Dim Result As Object = XtraInputBox.Show(xtr)

            ' Cancelling leaves Result as Nothing and YearStartDate unchanged. The success message
            ' is shown either way.
            If Result IsNot Nothing Then
                ERR += OBJ.SqlCommand("UPDATE TblProgSetting SET YearStartDate='" & CDate(Result) & "'", False)
            End If
            XtraMessageBox.Show("تم إنشاء قيد ختامي للحسابات بنجاح ", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Else
            ' On a failed save only the wait form is closed; the opening columns written above
            ' keep their new values.
            Try
                DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
            Catch
            End Try
        End If
    End Sub

    Friend Async Function QaidQuickFillGridAsync(Optional focusedRowIDNumber As Integer = -1, Optional ensureFocusedRowVisible As Boolean = False) As Task
        If Not _qaidQuickGridEnabled OrElse Not QaidQuickAllowOrderReload() Then Return

        ' Interlocked.Increment gives each call a distinct, increasing version, which is passed to
        ' whichever publisher runs below.
        Dim loadVersion = Interlocked.Increment(_qaidQuickLoadVersion)
        _qaidQuickLoading = True
        QaidQuickApplyModeLayout()

        ' A number of 0 or less skips the database and publishes an empty list of lines.
        Dim qaidNumber As Long = OBJ.ToDec(QaidID.Text, Nothing)
        Dim lines As List(Of VelratoQaidLineDraft) = Nothing
        Dim ex As Exception = Nothing

        Try
            If qaidNumber > 0 Then
                ' LoadLines runs on the thread pool, so the form stays responsive during the
                ' query.
                lines = Await Task.Run(Function() _qaidQuickWriter.LoadLines(qaidNumber))
            Else
                lines = New List(Of VelratoQaidLineDraft)()
            End If
        Catch callEx As Exception
            ex = callEx
        End Try

        ' Exactly one retry is made, and it is logged first. If the retry also fails, its
        ' exception replaces the first.
        If ex IsNot Nothing Then
            VelratoQaidWorkflowDiagnostics.Write("LOAD_RETRY", qaidNumber, "FIRST_FAILED")
            Try
                lines = Await Task.Run(Function() _qaidQuickWriter.LoadLines(qaidNumber))
                ex = Nothing
            Catch secondEx As Exception
                ex = secondEx
            End Try
        End If

        If ex IsNot Nothing Then
            VelratoFailureDiagnostics.Capture(ex, "FrmQaidMaly.LoadLines", "", Nothing)
            ' The failure path receives the same version and focus arguments as the success path.
            ' ConfigureAwait(False) is harmless here because only Return follows.
            Await QaidQuickPublishOnUiAsync(Sub() QaidQuickShowLoadFailed(loadVersion, qaidNumber, focusedRowIDNumber, ensureFocusedRowVisible)).ConfigureAwait(False)
            Return
        End If

        ' On success the loaded lines and focus options are published on the UI thread.
        Await QaidQuickPublishOnUiAsync(Sub() QaidQuickPublishLoaded(loadVersion, qaidNumber, lines, focusedRowIDNumber, ensureFocusedRowVisible)).ConfigureAwait(False)
    End Function

End Class
