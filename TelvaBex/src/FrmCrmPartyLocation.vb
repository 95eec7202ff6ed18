Imports DevExpress.XtraEditors

''' <summary>
''' حوار صغير لتحديد موقع عميل CRM: يستقبل الإحداثيات مباشرة من خرائط جوجل
''' (ألصق "32.88, 13.19" أو رابط Google Maps كامل ليُقرأ تلقائيًا) ويحفظها
''' عبر SetPartyLocation. الموقع يخدم إثبات الزيارة (الحضور الميداني): أول
''' وصول دقيق يلتقط الموقع تلقائيًا وهذا الحوار لتصحيحه يدويًا.
''' </summary>
Public Class FrmCrmPartyLocation
    Inherits XtraForm

    Private ReadOnly service As SilaCrmService
    Private ReadOnly crmPartyId As Long

    Public Sub New(s As SilaCrmService, partyId As Long, partyName As String)
        InitializeComponent()
        service = s
        crmPartyId = partyId
        ' A blank name keeps the plain header with no dangling separator.
        HeaderLabel.Text = "تحديد موقع العميل" & If(String.IsNullOrWhiteSpace(partyName), "", " — " & partyName)
        StatusLabel.Text = "ألصق الإحداثيات كما في خرائط جوجل، مثال: 32.88, 13.19"
        VelratoCrmUi.Attach(Me, Nothing)
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSave.Click
        Try
            Dim loc = SilaCrmService.ParseLocation(CoordinatesEdit.Text)
            ' Unreadable input gives Nothing, and the dialog stays open so the user can correct
            ' the pasted text without retyping it.
            If loc Is Nothing Then
                StatusLabel.Text = "تعذر قراءة الإحداثيات؛ اكتبها بالصيغة 32.88, 13.19 أو ألصق رابط خرائط جوجل."
                XtraMessageBox.Show(Me, "تعذر قراءة الإحداثيات. اكتب خط العرض وخط الطول بين فاصلة، أو ألصق رابط خرائط جوجل كما هو.", "تحديد الموقع", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            service.SetPartyLocation(crmPartyId, loc.Item1, loc.Item2)
            ' OK is set only after SetPartyLocation returns, so a caller seeing OK knows the
            ' location was stored; a failure jumps to the Catch and leaves the dialog open for
            ' retry.
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            StatusLabel.Text = ex.Message
            FrmVelratoErrorDetails.ShowFailureWithSeverity(
                "تعذر إكمال العملية. تحقق من البيانات ثم أعد المحاولة.",
                ex, "FrmCrmPartyLocation", Me, ex.Message, MessageBoxIcon.Error, "")
        End Try
    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles BtnCancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub
End Class
