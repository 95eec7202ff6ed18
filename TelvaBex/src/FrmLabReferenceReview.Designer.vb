<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmLabReferenceReview
    Inherits DevExpress.XtraEditors.XtraForm

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(FrmLabReferenceReview))
        HeaderLabel = New DevExpress.XtraEditors.LabelControl
        DescriptionLabel = New DevExpress.XtraEditors.LabelControl
        Body = New System.Windows.Forms.Panel
        Grid = New DevExpress.XtraGrid.GridControl
        View = New DevExpress.XtraGrid.Views.Grid.GridView
        Commands = New System.Windows.Forms.FlowLayoutPanel
        BtnApprove = New DevExpress.XtraEditors.SimpleButton
        StatusLabel = New DevExpress.XtraEditors.LabelControl
        CType(Grid, ComponentModel.ISupportInitialize).BeginInit()
        CType(View, ComponentModel.ISupportInitialize).BeginInit()
        Body.SuspendLayout()
        Commands.SuspendLayout()
        SuspendLayout()

        SilaLabChrome.ConfigureHeader(HeaderLabel, "HeaderLabel", "مراجعة مقترحات الوحدات والمجالات")
        SilaLabChrome.ConfigureDescription(DescriptionLabel, "DescriptionLabel", "الاقتراحات للمراجعة المحلية ولا تظهر في نتيجة المريض قبل اعتمادها؛ لا تختر حقلًا ذا وحدة مختلفة أو مجال موجود.")

        SilaLabChrome.ConfigureBody(Body, "Body")

        SilaLabChrome.ConfigureGrid(Grid, View, "Grid", "View", True)
        SilaLabChrome.ConfigureFind(View, "ابحث باسم التحليل أو الرمز أو الحالة أو المصدر...", "FieldLabel;FieldKey;Status;SourceUrl")
        View.OptionsBehavior.Editable = True
        View.RowHeight = 30
        Grid.RightToLeft = RightToLeft.No
        For Each column In {SilaLabChrome.AddColumn(View, "SourceUrl", "المصدر", 270, 120, True), SilaLabChrome.AddColumn(View, "Status", "الحالة", 185, 120, True), SilaLabChrome.AddColumn(View, "Applicability", "الانطباق", 255, 140, True), SilaLabChrome.AddColumn(View, "ProposedReference", "مرجع بالغين 18+", 140, 110, True), SilaLabChrome.AddColumn(View, "ReferenceCount", "مراجع موجودة", 105, 80, True), SilaLabChrome.AddColumn(View, "ProposedUnit", "الوحدة المقترحة", 110, 90, True), SilaLabChrome.AddColumn(View, "CurrentUnit", "الوحدة الحالية", 95, 80, True), SilaLabChrome.AddColumn(View, "FieldLabel", "التحليل", 190, 140, True), SilaLabChrome.AddColumn(View, "Selected", "اعتماد", 65, 60, True)}
            column.OptionsColumn.AllowEdit = column.FieldName = "Selected"
        Next
        Body.Controls.Add(Grid)

        SilaLabChrome.ConfigureRail(Commands, "Commands", DockStyle.Bottom)
        SilaLabChrome.ConfigureCommand(BtnApprove, "BtnApprove", "اعتماد المحدد", "اعتماد الوحدات والمجالات المقترحة المحددة فقط", "ApproveSvg", resources, 140)
        Commands.Controls.AddRange(New Control() {BtnApprove})

        SilaLabChrome.ConfigureStatus(StatusLabel, "StatusLabel", "حدد الحقول التي راجعت وحداتها ومجالاتها ثم «اعتماد المحدد».")

        SilaLabChrome.ApplyFormIdentity(Me, "FrmLabReferenceReview", "المختبر | مراجعة المقترحات", New Size(1180, 620), New Size(900, 460))
        Controls.Add(Body)
        Controls.Add(StatusLabel)
        Controls.Add(Commands)
        Controls.Add(DescriptionLabel)
        Controls.Add(HeaderLabel)
        CType(Grid, ComponentModel.ISupportInitialize).EndInit()
        CType(View, ComponentModel.ISupportInitialize).EndInit()
        Body.ResumeLayout(False)
        Commands.ResumeLayout(False)
        ResumeLayout(False)
    End Sub
    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents Grid As DevExpress.XtraGrid.GridControl
    Friend WithEvents View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnApprove As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
