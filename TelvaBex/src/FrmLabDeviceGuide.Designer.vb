<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmLabDeviceGuide
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub InitializeComponent()
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(FrmLabDeviceGuide))
        HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Body = New Windows.Forms.Panel()
        GuideMemo = New DevExpress.XtraEditors.MemoEdit()
        Commands = New Windows.Forms.FlowLayoutPanel()
        BtnCopy = New DevExpress.XtraEditors.SimpleButton()
        StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(GuideMemo.Properties, ComponentModel.ISupportInitialize).BeginInit()
        Body.SuspendLayout()
        Commands.SuspendLayout()
        SuspendLayout()
        ' 
        ' HeaderLabel
        ' 
        SilaLabChrome.ConfigureHeader(HeaderLabel, "HeaderLabel", "دليل ضبط الجهاز")
        ' 
        ' DescriptionLabel
        ' 
        SilaLabChrome.ConfigureDescription(DescriptionLabel, "DescriptionLabel", "اضبط هذه الخانات على شاشة الجهاز نفسه، ثم ارجع إلى «ربط أجهزة التحاليل» واحفظ الاتصال وافحص المنفذ.")
        ' 
        ' Body
        ' 
        SilaLabChrome.ConfigureBody(Body, "Body")
        ' 
        ' GuideMemo
        ' 
        SilaLabChrome.ConfigureReadOnlyMemo(GuideMemo, "GuideMemo", 10F)
        Body.Controls.Add(GuideMemo)
        ' 
        ' Commands
        ' 
        SilaLabChrome.ConfigureRail(Commands, "Commands", DockStyle.Bottom)
        ' 
        ' BtnCopy
        ' 
        SilaLabChrome.ConfigureCommand(BtnCopy, "BtnCopy", "نسخ النص", "نسخ الخطوات كلها لإرسالها أو طباعتها", "CopySvg", resources, 110)
        Commands.Controls.AddRange(New Control() {BtnCopy})
        ' 
        ' StatusLabel
        ' 
        SilaLabChrome.ConfigureStatus(StatusLabel, "StatusLabel", "الخطوات حسب عائلة الجهاز المختار وموديله.")
        ' 
        ' FrmLabDeviceGuide
        ' 
        SilaLabChrome.ApplyFormIdentity(Me, "FrmLabDeviceGuide", "المختبر | دليل ضبط الجهاز", New Size(760, 600), New Size(560, 420))
        Controls.Add(Body)
        Controls.Add(StatusLabel)
        Controls.Add(Commands)
        Controls.Add(DescriptionLabel)
        Controls.Add(HeaderLabel)
        CType(GuideMemo.Properties, ComponentModel.ISupportInitialize).EndInit()
        Body.ResumeLayout(False)
        Commands.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As Windows.Forms.Panel
    Friend WithEvents GuideMemo As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents Commands As Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnCopy As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
