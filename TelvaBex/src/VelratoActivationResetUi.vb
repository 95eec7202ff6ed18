' Asks the user to confirm deactivating this machine, then suspends the code and clears local
' activation on a background thread. The license work is captured before the dialog, so the
' wording and the suspension use the same snapshot. A false result or any exception shows one
' warning and returns False.
Imports System.Windows.Forms
Imports System.Diagnostics
Imports DevExpress.XtraEditors

Public NotInheritable Class VelratoActivationResetUi
    Private Sub New()
    End Sub

    Private Shared Sub ShowLocalCleanupFailure(owner As IWin32Window)
        XtraMessageBox.Show(owner, "لم يكتمل إلغاء التفعيل على هذا الجهاز. أغلق النسخ الأخرى من البرنامج ثم أعد المحاولة؛ وإن تكرر فتواصل مع سيلا.", "إلغاء التفعيل غير مكتمل", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    Public Shared Async Function ConfirmAndSuspendAsync(owner As IWin32Window) As Task(Of Boolean)
        Dim work = SilaActivationRuntime.CaptureLicenseWork()
        ' Only the Grouped route gets wording about this device alone; every other route gets the
        ' local-wipe wording.
        Dim firstSentence = If(work.Route = SilaLicenseRoute.Grouped,
                        "سيُلغى أولاً تفعيل هذا الجهاز لهذه الشركة، وتبقى الأجهزة الأخرى في الاشتراك كما هي.",
                        "سيُمسح أولاً التفعيل من هذا الجهاز، دون حذف قواعد بيانات الشركات أو ملفات البرنامج.")
        Dim message = firstSentence &
            vbCrLf &
            "بعدها يصبح الكود نفسه متاحًا لتفعيله على جهاز آخر، ويُسجَّل ذلك لدى سيلا. تعذر الاتصال لن يمنع حذف التفعيل من هذا الجهاز. هل تريد المتابعة؟"

        ' Button2 makes No the default, and any answer but Yes returns False untouched.
        If XtraMessageBox.Show(owner,
                                                   message, "إلغاء تفعيل هذا الجهاز",
                                                   MessageBoxButtons.YesNo,
                                                   MessageBoxIcon.Warning,
                                                   MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
            Return False
        End If

        Try
            ' Task.Run keeps the UI thread free while cleanup runs.
            If Await Task.Run(Function() SilaActivationRuntime.SuspendCodeAndClearLocalActivation(work)) Then
                Return True
            End If
            ShowLocalCleanupFailure(owner)
        Catch ex As Exception
            ' Logs only the exception type name, not its message.
            Trace.TraceWarning("Local activation cleanup did not complete: {0}", ex.GetType().Name)
            ShowLocalCleanupFailure(owner)
        End Try

        Return False
    End Function

End Class
