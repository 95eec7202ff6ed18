Imports System.Globalization
Imports DevExpress.XtraEditors

Public Class FrmVelratoProgress

    Private _total As Integer

    Public Sub New()
        InitializeComponent()
        ' تبدأ بحالة غير معلومة القيمة (شريط دوّار) حتى يُحدد العدد
        ProgressMarquee.Visible = True
        ProgressMain.Visible = False
    End Sub

    ''' يحدّد نص المرحلة وعدد الوحدات الكلّي. إنْ كان العدد صفراً يظلّ الشريط في وضع غير معلوم
    ''' القيمة (Marquee) لأنّ بداية المرحلة قد تكون بطيئة، فيبقى المستخدم مطمئناً أنّ العملية مستمرّة.
    ''' يُستدعى من أيّ خيط؛ يُعاد إلى خيط الواجهة تلقائيّاً.
    Public Sub SetStage(text As String, total As Integer)
        ' Checked before marshalling, because a disposed form has no handle to post to.
        If IsDisposed Then Return
        If InvokeRequired Then
            Try
                ' Posts without waiting, so the worker is never blocked; calls from one thread
                ' still apply in the order made.
                BeginInvoke(New Action(Of String, Integer)(AddressOf SetStage), text, total)
            Catch ex As InvalidOperationException
                ' الحوار أُغلق أثناء الانتظار — تجاهل هذه التحديثات العابرة.
            End Try
            Return
        End If

        ' A negative total falls back to marquee mode, the same as zero.
        _total = Math.Max(0, total)
        LabelCaption.Text = If(text, "")

        If _total > 0 Then
            ProgressMain.Properties.Minimum = 0
            ProgressMain.Properties.Maximum = _total
            ProgressMain.Position = 0
            ProgressMain.Visible = True
            ProgressMarquee.Visible = False
            ' Invariant n0 groups digits with commas, so 1234 shows as "1,234".
            LabelDetail.Text = "0 من " & _total.ToString("n0", CultureInfo.InvariantCulture)
        Else
            ProgressMarquee.Visible = True
            ProgressMain.Visible = False
            LabelDetail.Text = ""
        End If
    End Sub

    ''' يُبلغ عدد الوحدات المنجزة داخل المرحلة الجارية، فيتقدّم الشريط ويتحدّث العدّاد.
    Public Sub Report(done As Integer)
        If IsDisposed Then Return
        If InvokeRequired Then
            Try
                BeginInvoke(New Action(Of Integer)(AddressOf Report), done)
            Catch ex As InvalidOperationException
                ' الحوار أُغلق أثناء الانتظار — تجاهل هذه التحديثات العابرة.
            End Try
            Return
        End If

        If _total > 0 Then
            ' Clamped to 0.._total; with total 50, done 60 shows 50 and done -3 shows 0.
            Dim v As Integer = Math.Max(0, Math.Min(done, _total))
            ProgressMain.Position = v
            LabelDetail.Text = v.ToString("n0", CultureInfo.InvariantCulture) _
                & " من " & _total.ToString("n0", CultureInfo.InvariantCulture)
        End If
    End Sub

End Class
