' Imports prior-year comparative figures from another company-year database into a target
' financial period. On load, the source date range is pre-filled from the target period's dates
' moved back one year, and the database list is filled. The import button checks the input and
' asks for confirmation. It then runs SilaFinancialStatementsService.ImportComparative on a
' background thread, with the action controls disabled and a wait form shown. Success closes the
' dialog with OK. A failed outcome leaves it open and shows the message. TargetPeriodID must be
' set before the form loads, because both the default dates and the import read it.
Imports System.Threading.Tasks
Imports DevExpress.XtraEditors

Public Class FrmFinancialComparativeImport
    ''' <summary>
    ''' Gives a date editor a fixed position and size, centered text, one dropdown button on both
    ''' the editor and its calendar time part, and yyyy-MM-dd display.
    ''' </summary>
    Private Sub ConfigureDate(editor As DevExpress.XtraEditors.DateEdit, x As Integer, y As Integer)
        editor.Location = New System.Drawing.Point(x, y)
        editor.Size = New System.Drawing.Size(183, 22)
        editor.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        editor.Properties.Buttons.Clear()
        editor.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        editor.Properties.CalendarTimeProperties.Buttons.Clear()
        editor.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        editor.Properties.DisplayFormat.FormatString = "yyyy-MM-dd"
        editor.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
    End Sub

    ''' <summary>
    ''' Docks a 51x41 icon button to the right with a 28x28 SVG image. TabStop False keeps it out of
    ''' keyboard tab order.
    ''' </summary>
    Private Sub ConfigureButton(button As DevExpress.XtraEditors.SimpleButton, toolTip As String, image As DevExpress.Utils.Svg.SvgImage)
        button.Dock = System.Windows.Forms.DockStyle.Right
        button.Size = New System.Drawing.Size(51, 41)
        button.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        button.ImageOptions.SvgImage = image
        button.ImageOptions.SvgImageSize = New System.Drawing.Size(28, 28)
        button.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.TopLeft
        button.ToolTip = toolTip
        button.TabStop = False
    End Sub

    Public Property TargetPeriodID As Long

    Private Sub FrmFinancialComparativeImport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' When no period row comes back, the date editors keep their current values. AddYears(-1)
        ' maps a leap day to the last day of February of the year before.
        Dim period = VelratoFinancialStatementsSchemaService.GetPeriod(TargetPeriodID, Nothing)
        If period IsNot Nothing Then
            SourceFromDate.EditValue = CDate(period("FromDate")).AddYears(-1)
            SourceToDate.EditValue = CDate(period("ToDate")).AddYears(-1)
        End If
        LoadDatabaseNames()
    End Sub

    Private Sub LoadDatabaseNames()
        ' Clearing first stops repeated loads from piling up entries. The Contains check drops
        ' duplicate names after trimming, and blank names are skipped. Any load exception is
        ' swallowed, so the list may simply stay empty.
        SourceDatabase.Properties.Items.Clear()

        Try
            Dim databases = SilaFiscalYearClosingService.LoadCompanyYearDatabases()
            If databases IsNot Nothing Then
                For Each db As DataRow In databases.Rows
                    Dim dbName = Convert.ToString(db("DatabaseName")).Trim()
                    If dbName <> "" AndAlso Not SourceDatabase.Properties.Items.Contains(dbName) Then SourceDatabase.Properties.Items.Add(dbName)
                Next
            End If
        Catch
        End Try
    End Sub

    Private Sub FrmFinancialComparativeImport_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Escape closes only without modifiers and only when VelratoEscClose.ShouldClose agrees.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Async Sub BtnImport_Click(sender As Object, e As EventArgs) Handles BtnImport.Click
        ' All three inputs are required. The dates are only checked for presence, not for order.
        If String.IsNullOrWhiteSpace(SourceDatabase.Text) OrElse SourceFromDate.EditValue Is Nothing OrElse SourceToDate.EditValue Is Nothing Then
            XtraMessageBox.Show("أكمل اسم قاعدة البيانات ونطاق المقارنة.", "استيراد المقارنة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' Only an explicit Yes continues; closing the prompt counts as No.
        If XtraMessageBox.Show("سيتم فحص قاعدة البيانات المحددة للقراءة فقط وحفظ لقطة المقارنة في القاعدة الحالية. هل تريد المتابعة؟", "استيراد المقارنة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
        Try
            Me.PanelActions.Enabled = False
            Me.GroupImport.Enabled = False
            ' A wait form failure is ignored so the import still runs.
            Try
                DevExpress.XtraSplashScreen.SplashScreenManager.ShowDefaultWaitForm("استيراد المقارنة", "جار فحص وربط البيانات...")
            Catch
            End Try

            ' Values are read on the UI thread before Task.Run, so the worker never touches the
            ' controls.
            Dim sourceName = SourceDatabase.Text.Trim()
            Dim fromDate = CDate(SourceFromDate.EditValue)
            Dim toDate = CDate(SourceToDate.EditValue)
            Dim periodID = TargetPeriodID
            ' Await resumes on the WinForms UI thread, so the status label and DialogResult can be
            ' set directly afterward.
            Dim outcome = Await Task.Run(Function() SilaFinancialStatementsService.ImportComparative(sourceName, fromDate, toDate, periodID))
            Me.ImportStatus.Text = outcome.Message
            If Not outcome.Success Then
                XtraMessageBox.Show(outcome.Message, "استيراد المقارنة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' Exit Sub inside the Try still runs Finally, which re-enables the controls so the
                ' user can retry.
                Exit Sub
            End If

            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ' The status label gets a short message built from the exception text, with fixed
            ' fallback text. The details dialog then shows the full error.
            Me.ImportStatus.Text = VelratoFailureDiagnostics.CustomerMessage(ex.Message, "تعذر إكمال العملية. أعد قراءة السجل ثم راجع البيانات.")
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.", ex, "FrmFinancialComparativeImport.BtnImport_Click", Me, ex.Message, MessageBoxIcon.Error, "")
        Finally
            ' Runs on every path, including success, where the form is already closing.
            Try
                DevExpress.XtraSplashScreen.SplashScreenManager.CloseDefaultWaitForm()
            Catch
            End Try
            Me.PanelActions.Enabled = True
            Me.GroupImport.Enabled = True
        End Try
    End Sub
End Class
