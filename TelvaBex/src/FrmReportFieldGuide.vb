Imports DevExpress.XtraEditors

''' <summary>
''' نافذة الدليل المستقلة.
''' محتواها يعتمد على التحكم المشترك UcReportFieldGuide.
''' </summary>
Public Class FrmReportFieldGuide

    Public Sub New()
        Me.New("")
    End Sub

    ''' <param name="initialReportId">المعرّف الاختياري للتقرير الذي
    ''' سيُفتح مباشرة (عند عدم التمرير يُختار أول تقرير في القائمة).</param>
    Public Sub New(initialReportId As String)
        InitializeComponent()
        ' A blank id falls back to the first catalog report; if the catalog is empty, the passed
        ' value is kept.
        Dim lst = SilaReportFieldCatalog.Reports()
        Dim sel As String =
            If(String.IsNullOrWhiteSpace(initialReportId) AndAlso lst.Count > 0,
               lst(0).Id, initialReportId)

        Guide.FillReportPicker(sel)
        ' VB treats Nothing as equal to "", so a Nothing id also skips loading.
        If sel <> "" Then Guide.LoadReport(sel, Nothing, "")
    End Sub

    ''' <summary>الوصول إلى التحكم المشترك.</summary>
    Public ReadOnly Property GuideControl As UcReportFieldGuide
        Get
            Return Guide
        End Get
    End Property

    Private Sub Guide_CloseRequested() Handles Guide.CloseRequested
        Close()
    End Sub
End Class
