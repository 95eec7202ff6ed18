Imports DevExpress.XtraEditors

''' <summary>
''' دليل تشغيل المتجر المختصر بلغة عربية واضحة لمن لا يتقن المعلوماتية. يقرأ الملف
''' الجاهز <c>Store-Integration\START-HERE-AR.txt</c> الذي يُنسخ مع الإصدار الكامل،
''' بحيث ينسجم الدليل الظاهر مع الدليل الملحق دائمًا.
''' </summary>
Public Class FrmStoreGuide
    Inherits XtraForm

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' يعرض دليل المتجر؛ يعترض الدخول إذا غاب ملف الدليل.
    ''' </summary>
    Public Shared Sub Run(owner As Form)
        VelratoStoreAvailability.RequireAvailable()

        ' Resolved against the install folder, not the working directory, so starting from a
        ' shortcut elsewhere still finds the guide.
        Dim guidePath As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Store-Integration", "START-HERE-AR.txt")
        If Not System.IO.File.Exists(guidePath) Then
            Throw New InvalidOperationException("دليل المتجر غير موجود؛ استخدم نسخة سيلا الكاملة بعد البناء")
        End If

        Using frm As New FrmStoreGuide()
            ' Read as UTF-8 before the dialog opens, so the Arabic text is never shown garbled.
            frm.GuideText.Text = System.IO.File.ReadAllText(guidePath, System.Text.Encoding.UTF8)
            frm.StatusLabel.Text = "ابدأ بزر «تهيئة المتجر» في تبويب المتجر الإلكتروني من إعدادات النظام."
            frm.ShowDialog(owner)
        End Using
    End Sub

    Private Sub CopyButton_Click(sender As Object, e As EventArgs) Handles CopyButton.Click
        Try
            ' Throws on an empty guide or when another program holds the clipboard; both cases end
            ' up in the status line.
            Clipboard.SetText(GuideText.Text)
            StatusLabel.Text = "نُسخ الدليل."
        Catch ex As Exception
            StatusLabel.Text = VelratoFailureDiagnostics.CustomerFailureMessage(ex, "FrmStoreGuide.CopyButton_Click", "تعذر النسخ: " & ex.Message)
        End Try
    End Sub

    ' Esc يغلق النافذة.
    Private Sub FrmStoreGuide_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' KeyPreview lets Esc reach the form even while the memo has focus.
        If e.KeyCode = Keys.Escape AndAlso e.Modifiers = Keys.None AndAlso VelratoEscClose.ShouldClose(Me) Then
            e.Handled = True
            Close()
        End If
    End Sub
End Class
