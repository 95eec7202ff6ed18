' A form for viewing, testing and saving the company link (server, database, login and password)
' kept under StoreFolder. On load it fills the fields from a link that reads back, and otherwise
' shows a hint instead. Save and Test both build the link from the fields and stop unless IsUsable
' holds. Save writes the link and closes the form. Test runs TestConnection on a background task
' and shows its line on the UI thread.
Imports System.Threading.Tasks
Imports ZaldaTor.Core

Public Class FrmBranchOutboxLink

    ''' <summary>
    ''' Folder handed to both TryReadLink and SaveLink, so it should be set before the form loads.
    ''' </summary>
    Friend Property StoreFolder As String = String.Empty

    ''' <summary>
    ''' Blocks a second test while one is running; it is cleared only when the result reaches the UI
    ''' thread.
    ''' </summary>
    Private _testing As Boolean

    Private Sub FrmBranchOutboxLink_Load(sender As Object, e As EventArgs) Handles Me.Load

        Dim _existing As SilaBranchCompanyLinkData = Nothing
        ' When no link reads back, the fields stay empty and only the hint is shown.
        If VelratoBranchOutboxUpload.TryReadLink(StoreFolder, _existing) Then

            ServerEdit.Text = _existing.Server
            DatabaseEdit.Text = _existing.Database
            LoginEdit.Text = _existing.LoginName
            PasswordEdit.Text = _existing.Password
            StatusLine.Text = "الربط محفوظ. غيّره فقط إن تغيّر عنوان الشركة."

        Else

            StatusLine.Text = "الربط يُجهَّز من «نسخة للفرع». اكتبه هنا للحالات الخاصة فقط."

        End If

    End Sub

    Private Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click

        ' Only the password is left untrimmed, so its spaces stay part of it.
        Dim _data As New SilaBranchCompanyLinkData With {
            .Server = ServerEdit.Text.Trim(),
            .Database = DatabaseEdit.Text.Trim(),
            .LoginName = LoginEdit.Text.Trim(),
            .Password = PasswordEdit.Text
        }

        If Not _data.IsUsable Then

            StatusLine.Text = "اكتب المحرك وقاعدة الشركة واسم الدخول."
            Exit Sub

        End If

        Try

            ' Any exception here is shown on the status line and the form stays open for another
            ' try.
            VelratoBranchOutboxUpload.SaveLink(StoreFolder, _data)

        Catch _error As Exception

            StatusLine.Text = "تعذر حفظ الربط على هذا الجهاز."
            Exit Sub

        End Try

        VelratoOfflineDialogs.NoticeOne(Me, "ربط الشركة", "حُفظ ربط الشركة. اضغط «إرسال الآن» في صندوق الفرع ليذهب العمل إليها.", VelratoOfflineDialogs.DialogIcon.Information)
        ' Reached only after a successful save.
        Me.Close()

    End Sub

    Private Sub TestButton_Click(sender As Object, e As EventArgs) Handles TestButton.Click

        ' تُختبر القيم كما كُتبت حالاً دون حفظ.

        If _testing Then Exit Sub

        Dim _data As New SilaBranchCompanyLinkData With {
            .Server = ServerEdit.Text.Trim(),
            .Database = DatabaseEdit.Text.Trim(),
            .LoginName = LoginEdit.Text.Trim(),
            .Password = PasswordEdit.Text
        }

        If Not _data.IsUsable Then

            StatusLine.Text = "اكتب المحرك وقاعدة الشركة واسم الدخول."
            Exit Sub

        End If

        _testing = True
        TestButton.Enabled = False
        StatusLine.Text = "تُجرَّب الشركة…"

        ' الاختبار شبكة؛ يُركن إلى مسعى خلفي ويُعاد المسك إلى واجهة المسار.

        Task.Run(Function() SilaBranchCompanyLink.TestConnection(_data)).ContinueWith(
            Sub(done)

                ' A fault, cancellation or null result all give the same message, and Result is
                ' read only when none of these holds.
                Dim _line As String =
                    If(done.IsFaulted OrElse done.IsCanceled OrElse done.Result Is Nothing,
                       "تعذر الوصول إلى الشركة الآن. تأكد من تشغيل جهاز الشركة ومن الشبكة.",
                       done.Result.Line)

                ' The continuation runs off the UI thread, so the controls are updated through
                ' BeginInvoke.
                If Not Me.IsDisposed Then

                    Me.BeginInvoke(DirectCast(
                        Sub()

                            _testing = False
                            TestButton.Enabled = True
                            StatusLine.Text = _line

                        End Sub, MethodInvoker))

                End If

            End Sub)

    End Sub

    Private Sub CloseButton_Click(sender As Object, e As EventArgs) Handles CloseButton.Click

        ' Closes without saving, so unsaved edits are dropped.
        Me.Close()

    End Sub

End Class
