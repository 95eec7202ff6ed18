' Shows a preview of legacy order documents waiting to be linked, then applies the links in one
' database transaction. Loading checks readiness and reads the preview rows on a background task
' with its own connection, then fills the grid and status line on the UI thread. Applying needs a
' ready preview with rows, and the _busy flag blocks closing, Escape and repeated clicks until the
' transaction ends.
Imports DevExpress.XtraEditors

''' <summary>
''' نافذة ربط مستندات الأوامر القديمة: شاشة واحدة، شريط تحكم واحد،
''' ملخص ثم زر تنفيذ كل شيء في معاملة واحدة.
''' </summary>
Public Class FrmOrderLegacyLink

    Private _ready As Boolean
    Private _busy As Boolean

    ''' <summary>
    ''' Returns True at once when the current user value converts to zero, otherwise defers to the
    ''' permission check; an exception in either step counts as no permission.
    ''' </summary>
    Public Shared Function CanUse() As Boolean
        Try
            If CLng(OBJ.ToDec(User, Nothing)) = 0 Then Return True
            Return SilaPermissionEvaluator.CanExecuteLegacyField("BarSetting", False)
        Catch
            Return False
        End Try
    End Function

    Private Sub BtnClose_Click(sender As Object, e As EventArgs) Handles BtnClose.Click
        Close()
    End Sub

    Private Sub FrmOrderLegacyLink_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' The window stays open while applying so it cannot close mid-transaction.
        If _busy AndAlso e.CloseReason = CloseReason.UserClosing Then e.Cancel = True
    End Sub

    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' Escape closes the form only when idle; while applying, the key passes to the base
        ' handling and does not close the form.
        If keyData = Keys.Escape AndAlso Not _busy Then
            Close()
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Async Sub FrmOrderLegacyLink_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Await LoadPreviewAsync()
    End Sub

    Private Async Function LoadPreviewAsync() As Task
        ' The connection string is read on the UI thread so the background task can open its own
        ' connection from it.
        Dim connectionString = OBJ.SQLconn.ConnectionString
        StatusLabel.Text = "جاري قراءة المستندات القديمة..."
        BtnApply.Enabled = False
        Try
            ' The preview query runs only when the database is ready, so Item2 is Nothing whenever
            ' Item1 is False.
            Dim data = Await Task.Run(Function() As Tuple(Of Boolean, DataTable)
                                          Using cn As New SqlClient.SqlConnection(connectionString)
                                              cn.Open()
                                              Dim ready = VelratoOrderLegacyLinkService.Ready(cn, Nothing)
                                              Return Tuple.Create(ready, If(ready, VelratoOrderLegacyLinkService.Preview(cn, Nothing), Nothing))
                                          End Using
                                      End Function)
            ' The form may have closed during the await, and touching its controls then would
            ' fail, so the result is dropped.
            If IsDisposed Then Exit Function
            _ready = data.Item1
            If Not _ready Then
                PreviewGrid.DataSource = Nothing
                StatusLabel.Text = "حدّث قاعدة بيانات الشركة أولًا؛ هذه الأداة تحتاج آخر تحديث للبرنامج."
                Exit Function
            End If
            Dim table = data.Item2
            PreviewGrid.DataSource = table
            ' Rows with a LinkKind above zero are lines to link and the rest are work orders to
            ' create; for example, 10 rows with 7 positive kinds give 7 links and 3 creations.
            Dim linkCount = table.Rows.Cast(Of DataRow)().Count(Function(row) CInt(row("LinkKind")) > 0)
            Dim createCount = table.Rows.Count - linkCount
            ' Sales orders are counted by distinct OrderSheetID:OrderFatoraID keys, built with the
            ' invariant culture; rows (5,12), (5,12) and (6,12) count as 2 orders.
            Dim orderCount = table.Rows.Cast(Of DataRow)() _
                .Select(Function(row) Convert.ToString(row("OrderSheetID"), Globalization.CultureInfo.InvariantCulture) & ":" &
                                      Convert.ToString(row("OrderFatoraID"), Globalization.CultureInfo.InvariantCulture)) _
                .Distinct().Count()
            If table.Rows.Count = 0 Then
                StatusLabel.Text = "لا توجد مستندات قديمة بانتظار الربط."
            Else
                StatusLabel.Text = "سطور ستُربط: " & linkCount.ToString("n0", Globalization.CultureInfo.CurrentCulture) _
                                   & If(createCount > 0, "    |    أوامر عمل ستُنشأ: " & createCount.ToString("n0", Globalization.CultureInfo.CurrentCulture), "") _
                                   & "    |    أوامر البيع: " & orderCount.ToString("n0", Globalization.CultureInfo.CurrentCulture)
            End If
            ' Apply stays disabled for an empty preview, and also after a read failure, because it
            ' was disabled before the Try.
            BtnApply.Enabled = table.Rows.Count > 0
        Catch ex As Exception
            StatusLabel.Text = "تعذرت قراءة المستندات القديمة: " & ex.Message
        End Try
    End Function

    Private Async Sub BtnApply_Click(sender As Object, e As EventArgs) Handles BtnApply.Click
        ' State and permission are checked again at click time, so a second click while busy or a
        ' lost permission does nothing.
        If _busy OrElse Not _ready OrElse Not CanUse() Then Exit Sub
        If Not XtraMessageBox.Show(Me, "ربط المستندات المعروضة بسطور أوامرها الآن؟" & Environment.NewLine _
                                       & "لا تتغير القيود ولا المخزون ولا التكلفة؛ الربط للمتابعة فقط.",
                                   "ربط مستندات الأوامر القديمة", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then Exit Sub
        _busy = True
        BtnApply.Enabled = False
        UseWaitCursor = True
        Dim connectionString = OBJ.SQLconn.ConnectionString
        Dim userId As Long = CLng(OBJ.ToDec(User, Nothing))
        Try
            Dim result = Await Task.Run(Of VelratoOrderLegacyLinkResult)(Function() As VelratoOrderLegacyLinkResult
                                                                          Using cn As New SqlClient.SqlConnection(connectionString)
                                                                              cn.Open()
                                                                              ' If Apply throws, Commit is never reached, and
                                                                              ' disposing the uncommitted transaction rolls back
                                                                              ' its changes.
                                                                              Using trn = cn.BeginTransaction(IsolationLevel.ReadCommitted)
                                                                                  Dim outcome = VelratoOrderLegacyLinkService.Apply(cn, trn, userId)
                                                                                  trn.Commit()
                                                                                  Return outcome
                                                                              End Using
                                                                          End Using
                                                                      End Function)
            SetUserHistory(0, 0, "ربط مستندات الأوامر القديمة", "ربط مستندات الأوامر القديمة: " & result.Summary() & " عند الساعة: " & Date.Now.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture))
            UseWaitCursor = False
            XtraMessageBox.Show(Me, result.Summary(), "ربط مستندات الأوامر القديمة", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' _busy must be cleared before Close, because Close raises FormClosing as a user close
            ' and the handler would cancel it.
            _busy = False
            DialogResult = DialogResult.OK
            Close()
        Catch ex As InvalidOperationException
            UseWaitCursor = False
            XtraMessageBox.Show(Me, ex.Message, "ربط مستندات الأوامر القديمة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            BtnApply.Enabled = True
        Catch ex As Exception
            UseWaitCursor = False
            FrmVelratoErrorDetails.ShowFailureWithSeverity("تعذر ربط المستندات القديمة ولم يُكتب شيء. أعد المحاولة بعد قليل.", ex, "FrmOrderLegacyLink.BtnApply_Click", Me, ex.Message, MessageBoxIcon.Warning, "")
            BtnApply.Enabled = True
        Finally
            ' Runs on every path, so a failure does not leave the form stuck in the busy state.
            _busy = False
            UseWaitCursor = False
        End Try
    End Sub
End Class
