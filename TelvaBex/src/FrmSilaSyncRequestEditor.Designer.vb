<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmSilaSyncRequestEditor
    Inherits DevExpress.XtraEditors.XtraForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSilaSyncRequestEditor))
        Me.components = New System.ComponentModel.Container()
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.InfoGroup = New DevExpress.XtraEditors.GroupControl()
        Me.InfoGrid = New System.Windows.Forms.TableLayoutPanel()
        Me.KindValue = New DevExpress.XtraEditors.TextEdit()
        Me.StateValue = New DevExpress.XtraEditors.TextEdit()
        Me.UserValue = New DevExpress.XtraEditors.TextEdit()
        Me.SourceValue = New DevExpress.XtraEditors.TextEdit()
        Me.ReceivedValue = New DevExpress.XtraEditors.TextEdit()
        Me.ProcessedValue = New DevExpress.XtraEditors.TextEdit()
        Me.AttemptsValue = New DevExpress.XtraEditors.TextEdit()
        Me.DocumentValue = New DevExpress.XtraEditors.TextEdit()
        Me.Pages = New DevExpress.XtraTab.XtraTabControl()
        Me.PayloadTab = New DevExpress.XtraTab.XtraTabPage()
        Me.ResultTab = New DevExpress.XtraTab.XtraTabPage()
        Me.ErrorTab = New DevExpress.XtraTab.XtraTabPage()
        Me.StackTab = New DevExpress.XtraTab.XtraTabPage()
        Me.AuditTab = New DevExpress.XtraTab.XtraTabPage()
        Me.PayloadMemo = New DevExpress.XtraEditors.MemoEdit()
        Me.ResultMemo = New DevExpress.XtraEditors.MemoEdit()
        Me.ErrorMemo = New DevExpress.XtraEditors.MemoEdit()
        Me.StackMemo = New DevExpress.XtraEditors.MemoEdit()
        Me.AuditMemo = New DevExpress.XtraEditors.MemoEdit()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Commands = New System.Windows.Forms.TableLayoutPanel()
        Me.ValidateButton = New DevExpress.XtraEditors.SimpleButton()
        Me.SendButton = New DevExpress.XtraEditors.SimpleButton()
        Me.CopyButton = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.InfoGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Pages, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Pages.SuspendLayout()
        CType(Me.PayloadMemo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ResultMemo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ErrorMemo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StackMemo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AuditMemo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.HeaderLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.HeaderLabel.Height = 34
        Me.HeaderLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.HeaderLabel.Text = "تفاصيل طلب المزامنة"
        Me.HeaderLabel.Appearance.Font = New System.Drawing.Font("Segoe UI", 11.0!, System.Drawing.FontStyle.Bold)
        Me.HeaderLabel.Appearance.Options.UseFont = True
        Me.HeaderLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.HeaderLabel.Appearance.Options.UseTextOptions = True
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.DescriptionLabel.Dock = System.Windows.Forms.DockStyle.Top
        Me.DescriptionLabel.Height = 26
        Me.DescriptionLabel.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.DescriptionLabel.Text = "ما أرسله مستخدم الويب، وما ردّ به العامل، ونص الخطأ وسجل الطلب."
        Me.DescriptionLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.DescriptionLabel.Appearance.Options.UseTextOptions = True
        '
        'Body
        '
        Me.Body.Name = "Body"
        Me.Body.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Body.Padding = New System.Windows.Forms.Padding(6, 2, 6, 2)
        '
        'InfoGroup
        '
        ConfigureGroup(Me.InfoGroup, "InfoGroup", "الطلب", New Integer() {34, 34, 34, 34})
        ConfigurePairs(Me.InfoGrid, "InfoGrid", New Integer() {34, 34, 34, 34})
        PlaceValue(Me.InfoGrid, "النوع :", Me.KindValue, "KindValue", 0, 0)
        PlaceValue(Me.InfoGrid, "الحالة :", Me.StateValue, "StateValue", 1, 0)
        PlaceValue(Me.InfoGrid, "المستخدم :", Me.UserValue, "UserValue", 0, 1)
        PlaceValue(Me.InfoGrid, "المصدر :", Me.SourceValue, "SourceValue", 1, 1)
        PlaceValue(Me.InfoGrid, "الاستلام :", Me.ReceivedValue, "ReceivedValue", 0, 2)
        PlaceValue(Me.InfoGrid, "المعالجة :", Me.ProcessedValue, "ProcessedValue", 1, 2)
        PlaceValue(Me.InfoGrid, "المحاولات :", Me.AttemptsValue, "AttemptsValue", 0, 3)
        PlaceValue(Me.InfoGrid, "المستند :", Me.DocumentValue, "DocumentValue", 1, 3)
        Me.InfoGroup.Controls.Add(Me.InfoGrid)
        '
        'Pages
        '
        Me.Pages.Name = "Pages"
        Me.Pages.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'pages and their memos
        '
        ConfigurePage(Me.PayloadTab, "PayloadTab", "الحمولة", "TabPayloadSvg", resources)
        ConfigurePage(Me.ResultTab, "ResultTab", "النتيجة", "TabResultSvg", resources)
        ConfigurePage(Me.ErrorTab, "ErrorTab", "الخطأ", "TabErrorSvg", resources)
        ConfigurePage(Me.StackTab, "StackTab", "المكدس", "TabStackSvg", resources)
        ConfigurePage(Me.AuditTab, "AuditTab", "السجل", "TabAuditSvg", resources)
        Me.Pages.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.PayloadTab, Me.ResultTab, Me.ErrorTab, Me.StackTab, Me.AuditTab})
        Me.Pages.SelectedTabPage = Me.PayloadTab
        '
        'PayloadMemo / ResultMemo / StackMemo: left-to-right; ErrorMemo / AuditMemo: Arabic text
        '
        ConfigureMemo(Me.PayloadMemo, "PayloadMemo", True)
        ConfigureMemo(Me.ResultMemo, "ResultMemo", True)
        ConfigureMemo(Me.ErrorMemo, "ErrorMemo", False)
        ConfigureMemo(Me.StackMemo, "StackMemo", True)
        ConfigureMemo(Me.AuditMemo, "AuditMemo", False)
        Me.PayloadTab.Controls.Add(Me.PayloadMemo)
        Me.ResultTab.Controls.Add(Me.ResultMemo)
        Me.ErrorTab.Controls.Add(Me.ErrorMemo)
        Me.StackTab.Controls.Add(Me.StackMemo)
        Me.AuditTab.Controls.Add(Me.AuditMemo)
        '
        'layout inside Body
        '
        Me.Body.Controls.Add(Me.Pages)
        Me.Body.Controls.Add(Me.InfoGroup)
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.StatusLabel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusLabel.Height = 32
        Me.StatusLabel.Padding = New System.Windows.Forms.Padding(10, 3, 10, 3)
        Me.StatusLabel.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.StatusLabel.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.NoWrap
        Me.StatusLabel.Appearance.Options.UseTextOptions = True
        '
        'Commands
        '
        Me.Commands.Name = "Commands"
        Me.Commands.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Commands.Height = 49
        Me.Commands.Padding = New System.Windows.Forms.Padding(4)
        Me.Commands.RowCount = 1
        Me.Commands.ColumnCount = 4
        For column = 0 To 2
            Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
        Next
        Me.Commands.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Commands.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        ConfigureCommand(Me.ValidateButton, "ValidateButton", "تحقق", "فحص بنية الحمولة المعدّلة قبل الإرسال (JSON بإصدار 1، السطور، ومرجع الالتقاط كما هو)", "ValidateSvg", resources, 150)
        ConfigureCommand(Me.SendButton, "SendButton", "إرسال كطلب جديد", "يرسل الحمولة المعدّلة طلبًا جديدًا باسم مستخدم الويب الأصلي، ويُلغى الطلب الأصلي ويبقى في السجل", "SendSvg", resources, 150)
        ConfigureCommand(Me.CopyButton, "CopyButton", "نسخ للدعم", "نسخ رقم الطلب ونوعه وحالته ونص الخطأ والمكدس، بلا محتوى المستند", "CopySvg", resources, 150)
        Me.Commands.Controls.Add(Me.ValidateButton, 0, 0)
        Me.Commands.Controls.Add(Me.SendButton, 1, 0)
        Me.Commands.Controls.Add(Me.CopyButton, 2, 0)
        '
        'FrmSilaSyncRequestEditor
        '
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(940, 640)
        Me.MinimumSize = New System.Drawing.Size(820, 560)
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        Me.IconOptions.Image = Global.TelvaBex.My.Resources.Resources.OS_png
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.Name = "FrmSilaSyncRequestEditor"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "مركز المزامنة | تفاصيل الطلب"
        CType(Me.PayloadMemo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ResultMemo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ErrorMemo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StackMemo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AuditMemo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InfoGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Pages, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Pages.ResumeLayout(False)
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    Friend WithEvents InfoGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents InfoGrid As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents KindValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents StateValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents UserValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SourceValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ReceivedValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ProcessedValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents AttemptsValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DocumentValue As DevExpress.XtraEditors.TextEdit
    Friend WithEvents Pages As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents PayloadTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ResultTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ErrorTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents StackTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents AuditTab As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents PayloadMemo As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents ResultMemo As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents ErrorMemo As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents StackMemo As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents AuditMemo As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ValidateButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SendButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents CopyButton As DevExpress.XtraEditors.SimpleButton
End Class
