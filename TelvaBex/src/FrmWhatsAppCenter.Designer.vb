Imports System.Threading

Partial Public Class FrmWhatsAppCenter
    Inherits DevExpress.XtraEditors.XtraForm

    Private _authenticatedUserNumber As Long = -1
    Private _bulkRows As New List(Of VelratoWhatsAppImportRow)()
    Private _bulkRejectedRows As New List(Of VelratoWhatsAppImportRow)()
    ReadOnly _individualPreviewCycle As New VelratoWhatsAppPreviewCycle()
    Private _individualVerificationState As SilaWhatsAppPhoneVerificationState = SilaWhatsAppPhoneVerificationState.NotRequested
    ReadOnly _batchCommandCycle As New VelratoWhatsAppBatchCommandCycle()
    ReadOnly _uiCancellation As New CancellationTokenSource()
    ReadOnly _railWanted As New HashSet(Of DevExpress.XtraEditors.SimpleButton)()
    ReadOnly _railTab As New Dictionary(Of DevExpress.XtraEditors.SimpleButton, DevExpress.XtraTab.XtraTabPage)()
    Private _logCurrentPage As Integer = 1
    Private _logLastPage As Integer = 1
    Private _logPageSize As Integer = 50

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CommandRail As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnLinkExistingSession As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCreateSession As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnConnectSession As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCompleteDeletion As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDisconnectSession As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRestartSession As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnTestSession As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDeleteSession As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents MainTabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents BtnRefreshStatus As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnIndividualEnqueue As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnBulkEnqueue As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnBulkPreview As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPauseBatch As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnResumeBatch As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCancelBatch As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnTemplateAdd As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnTemplateEdit As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnTemplateDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRuleAdd As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRuleEdit As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRuleDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnQueueRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnToggleQueueDetails As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnQueuePause As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnQueueResume As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnQueueCancel As DevExpress.XtraEditors.SimpleButton

    Private Shared ReadOnly CenterFailureTimes As New Dictionary(Of String, Date)(StringComparer.Ordinal)

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmWhatsAppCenter))
        components = New ComponentModel.Container()
        CreateControls()
        BuildChrome()
        BuildMainTabs(resources)
        BuildConnectionPage(resources)
        BuildSessionAdvanced(resources)
        BuildIndividualPage(resources)
        BuildBulkPage(resources)
        BuildTemplatesRulesPage(resources)
        BuildQueuePage(resources)
        BuildCommandRail(resources)
        ApplyCenterTabOrder()
        RegisterRailButtons()
        '
        'FrmWhatsAppCenter
        '
        Font = New Drawing.Font("Segoe UI", 9.0!)
        AutoScaleDimensions = New SizeF(7.0!, 15.0!)
        AutoScaleMode = Windows.Forms.AutoScaleMode.Font
        ClientSize = New Size(1180, 680)
        Controls.Add(MainTabs)
        Controls.Add(StatusLabel)
        Controls.Add(CommandRail)
        Controls.Add(DescriptionLabel)
        Controls.Add(HeaderLabel)
        IconOptions.Image = My.Resources.Resources.OS_png
        KeyPreview = True
        MinimumSize = New Size(960, 640)
        Name = "FrmWhatsAppCenter"
        RightToLeft = Windows.Forms.RightToLeft.Yes
        RightToLeftLayout = True
        StartPosition = FormStartPosition.CenterScreen
        Text = "واتساب | مركز واتساب"
    End Sub

    Private Sub BuildChrome()
        '
        'HeaderLabel
        '
        HeaderLabel.Appearance.Font = New Drawing.Font("Segoe UI", 11.0!, Drawing.FontStyle.Bold)
        HeaderLabel.Appearance.Options.UseFont = True
        HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        HeaderLabel.Dock = DockStyle.Top
        HeaderLabel.Height = 34
        HeaderLabel.Name = "HeaderLabel"
        HeaderLabel.Padding = New Padding(10, 0, 10, 0)
        HeaderLabel.Text = "مركز واتساب"
        '
        'DescriptionLabel
        '
        DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        DescriptionLabel.Dock = DockStyle.Top
        DescriptionLabel.Height = 26
        DescriptionLabel.Name = "DescriptionLabel"
        DescriptionLabel.Padding = New Padding(10, 0, 10, 0)
        DescriptionLabel.Text = "اربط واتساب، أرسل رسائل لعملائك، وتابع ما أُرسل منها من نافذة واحدة."
        '
        'StatusLabel
        '
        StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        StatusLabel.Dock = DockStyle.Bottom
        StatusLabel.Height = 32
        StatusLabel.Name = "StatusLabel"
        StatusLabel.Padding = New Padding(10, 0, 10, 0)
        StatusLabel.Text = "جاهز."
        '
        'CommandRail
        '
        CommandRail.Dock = DockStyle.Bottom
        CommandRail.Height = 49
        CommandRail.Name = "CommandRail"
        CommandRail.Padding = New Padding(4)
    End Sub

    Private Sub BuildCommandRail(resources As System.ComponentModel.ComponentResourceManager)
        ConfigureRailButton(BtnCreateSession, resources, "BtnCreateSession.ImageOptions.SvgImage", "BtnCreateSession", "إنشاء جلسة", "إنشاء جلسة واتساب جديدة لهذا الجهاز")
        ConfigureRailButton(BtnLinkExistingSession, resources, "BtnLinkExistingSession.ImageOptions.SvgImage", "BtnLinkExistingSession", "ربط جلسة", "ربط جلسة أنشأتها في حساب سيلا على موقع واتساب بلصق مفتاحها أو رابطها")
        ConfigureRailButton(BtnConnectSession, resources, "BtnConnectSession.ImageOptions.SvgImage", "BtnConnectSession", "عرض QR", "الاتصال وعرض رمز الربط")
        ConfigureRailButton(BtnCompleteDeletion, resources, "BtnCompleteDeletion.ImageOptions.SvgImage", "BtnCompleteDeletion", "إكمال الحذف", "إكمال حذف الجلسة السابقة ثم إنشاء جلسة جديدة")
        ConfigureRailButton(BtnDisconnectSession, resources, "BtnDisconnectSession.ImageOptions.SvgImage", "BtnDisconnectSession", "فصل", "فصل الجلسة دون حذفها")
        ConfigureRailButton(BtnRestartSession, resources, "BtnRestartSession.ImageOptions.SvgImage", "BtnRestartSession", "إعادة تشغيل", "إعادة تشغيل الجلسة")
        ConfigureRailButton(BtnTestSession, resources, "BtnTestSession.ImageOptions.SvgImage", "BtnTestSession", "اختبار", "تجهيز رسالة اختبار آمنة")
        ConfigureRailButton(BtnDeleteSession, resources, "BtnDeleteSession.ImageOptions.SvgImage", "BtnDeleteSession", "حذف", "حذف الجلسة نهائيًا")
        ConfigureRailButton(BtnRefreshStatus, resources, "BtnRefreshStatus.ImageOptions.SvgImage", "BtnRefreshStatus", "تحديث الحالة", "تحديث حالة اتصال واتساب")
        ConfigureRailButton(BtnIndividualEnqueue, resources, "BtnIndividualEnqueue.ImageOptions.SvgImage", "BtnIndividualEnqueue", "إضافة للطابور", "إضافة الرسالة للطابور مباشرة")
        ConfigureRailButton(BtnBulkEnqueue, resources, "BtnBulkEnqueue.ImageOptions.SvgImage", "BtnBulkEnqueue", "إضافة الحملة", "اعتماد وإضافة الحملة")
        ConfigureRailButton(BtnBulkPreview, resources, "SvgPreviewCommand", "BtnBulkPreview", "معاينة", "معاينة الحملة")
        ConfigureRailButton(BtnPauseBatch, resources, "BtnPauseBatch.ImageOptions.SvgImage", "BtnPauseBatch", "إيقاف مؤقت", "إيقاف الحملة مؤقتًا")
        ConfigureRailButton(BtnResumeBatch, resources, "BtnResumeBatch.ImageOptions.SvgImage", "BtnResumeBatch", "استئناف", "استئناف الحملة")
        ConfigureRailButton(BtnCancelBatch, resources, "BtnCancelBatch.ImageOptions.SvgImage", "BtnCancelBatch", "إلغاء", "إلغاء الحملة")
        ConfigureRailButton(BtnTemplateAdd, resources, "BtnTemplateAdd.ImageOptions.SvgImage", "BtnTemplateAdd", "قالب جديد", "إضافة قالب رسالة")
        ConfigureRailButton(BtnTemplateEdit, resources, "BtnTemplateEdit.ImageOptions.SvgImage", "BtnTemplateEdit", "تعديل القالب", "تعديل القالب المحدد")
        ConfigureRailButton(BtnTemplateDelete, resources, "BtnTemplateDelete.ImageOptions.SvgImage", "BtnTemplateDelete", "حذف القالب", "حذف القالب المحدد")
        ConfigureRailButton(BtnRuleAdd, resources, "BtnRuleAdd.ImageOptions.SvgImage", "BtnRuleAdd", "قاعدة جديدة", "إضافة قاعدة أتمتة")
        ConfigureRailButton(BtnRuleEdit, resources, "BtnRuleEdit.ImageOptions.SvgImage", "BtnRuleEdit", "تعديل القاعدة", "تعديل القاعدة المحددة")
        ConfigureRailButton(BtnRuleDelete, resources, "BtnRuleDelete.ImageOptions.SvgImage", "BtnRuleDelete", "حذف القاعدة", "حذف القاعدة المحددة")
        ConfigureRailButton(BtnQueueRefresh, resources, "BtnQueueRefresh.ImageOptions.SvgImage", "BtnQueueRefresh", "تحديث", "تحديث الطابور")
        ConfigureRailButton(BtnToggleQueueDetails, resources, "SvgQueueDetails", "BtnToggleQueueDetails", "التفاصيل", "إظهار أو إخفاء تفاصيل الرسالة")
        ConfigureRailButton(BtnQueuePause, resources, "BtnQueuePause.ImageOptions.SvgImage", "BtnQueuePause", "إيقاف الدفعة", "إيقاف الدفعة المحددة")
        ConfigureRailButton(BtnQueueResume, resources, "BtnQueueResume.ImageOptions.SvgImage", "BtnQueueResume", "استئناف الدفعة", "استئناف الدفعة المحددة")
        ConfigureRailButton(BtnQueueCancel, resources, "BtnQueueCancel.ImageOptions.SvgImage", "BtnQueueCancel", "إلغاء الدفعة", "إلغاء الدفعة المحددة")
        ConfigureRailButton(BtnClose, resources, "BtnClose.ImageOptions.SvgImage", "BtnClose", "إغلاق", "إغلاق مركز واتساب")

        Dim buttons = New DevExpress.XtraEditors.SimpleButton() {
            BtnCreateSession, BtnLinkExistingSession, BtnConnectSession, BtnCompleteDeletion, BtnDisconnectSession, BtnRestartSession, BtnTestSession, BtnDeleteSession,
            BtnRefreshStatus, BtnIndividualEnqueue, BtnBulkPreview, BtnBulkEnqueue, BtnPauseBatch, BtnResumeBatch, BtnCancelBatch,
            BtnTemplateAdd, BtnTemplateEdit, BtnTemplateDelete, BtnRuleAdd, BtnRuleEdit, BtnRuleDelete,
            BtnQueueRefresh, BtnToggleQueueDetails, BtnQueuePause, BtnQueueResume, BtnQueueCancel
        }
        CommandRail.ColumnCount = buttons.Length + 2
        For i = 0 To buttons.Length - 1
            CommandRail.ColumnStyles.Add(New Windows.Forms.ColumnStyle(SizeType.AutoSize))
            CommandRail.Controls.Add(buttons(i), i, 0)
        Next
        CommandRail.ColumnStyles.Add(New Windows.Forms.ColumnStyle(SizeType.Percent, 100.0!))
        CommandRail.ColumnStyles.Add(New Windows.Forms.ColumnStyle(SizeType.AutoSize))
        CommandRail.Controls.Add(BtnClose, buttons.Length + 1, 0)
        CommandRail.RowCount = 1
        CommandRail.RowStyles.Add(New Windows.Forms.RowStyle(SizeType.Percent, 100.0!))
        BtnTemplateEdit.Enabled = False
        BtnTemplateDelete.Enabled = False
        BtnRuleEdit.Enabled = False
        BtnRuleDelete.Enabled = False
        For Each button In {BtnCreateSession, BtnLinkExistingSession, BtnConnectSession, BtnCompleteDeletion, BtnDisconnectSession, BtnRestartSession, BtnTestSession, BtnDeleteSession, BtnPauseBatch, BtnResumeBatch, BtnCancelBatch, BtnQueuePause, BtnQueueResume, BtnQueueCancel}
            button.Visible = False
        Next
    End Sub

    Private Shared Sub ConfigureRailButton(button As DevExpress.XtraEditors.SimpleButton, resources As System.ComponentModel.ComponentResourceManager, key As String, controlName As String, text As String, toolTip As String)
        ConfigureTextButton(button, resources, key, controlName, text, toolTip)
        button.Anchor = AnchorStyles.None
        button.Margin = New Padding(2, 0, 2, 0)
        button.MinimumSize = New Size(128, 41)
        button.Size = New Size(128, 41)
        button.RightToLeft = Windows.Forms.RightToLeft.Yes
    End Sub


End Class
