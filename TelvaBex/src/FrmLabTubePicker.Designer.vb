<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmLabTubePicker
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmLabTubePicker))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.TableLayoutPanel()
        Me.CodeEditor = New DevExpress.XtraEditors.TextEdit()
        Me.Grid = New DevExpress.XtraGrid.GridControl()
        Me.View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnPick = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.CodeEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.View, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        SilaLabChrome.ConfigureHeader(Me.HeaderLabel, "HeaderLabel", "اختيار العينة")
        '
        'DescriptionLabel
        '
        SilaLabChrome.ConfigureDescription(Me.DescriptionLabel, "DescriptionLabel", "امسح باركود العينة أو اكتب رقمها، أو اختر الأنبوب من الجدول؛ يُعرض المريض قبل الربط للتأكيد.")
        '
        'Body
        '
        SilaLabChrome.ConfigureBody(Me.Body, "Body")
        Me.Body.ColumnCount = 1
        Me.Body.RowCount = 2
        Me.Body.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.Body.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 40.0!))
        Me.Body.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        '
        'CodeEditor
        '
        SilaLabChrome.ConfigureEditor(Me.CodeEditor, "CodeEditor", "امسح باركود العينة أو اكتب رقمها ثم Enter")
        Me.CodeEditor.Properties.MaxLength = 50
        Me.CodeEditor.ToolTip = "رقم العينة كما على الملصق (مثل 251013-12) أو الباركود؛ فارغ = الأنبوب المحدد في الجدول"
        '
        'Grid
        '
        SilaLabChrome.ConfigureGrid(Me.Grid, Me.View, "Grid", "View", True)
        SilaLabChrome.ConfigureFind(Me.View, "ابحث باسم المريض أو التحليل أو رقم الأنبوب...", "SampleCode;SickName;Tests")
        SilaLabChrome.AddColumn(Me.View, "SampleCode", "رقم الأنبوب", 110, 95, True)
        SilaLabChrome.AddColumn(Me.View, "SickName", "المريض", 200, 140, True)
        SilaLabChrome.AddColumn(Me.View, "SickNo", "الملف", 70, 60, True)
        SilaLabChrome.AddColumn(Me.View, "Tests", "التحاليل", 260, 160, True)
        SilaLabChrome.AddColumn(Me.View, "StatusText", "الحالة", 90, 80, True)
        Dim collectedColumn As DevExpress.XtraGrid.Columns.GridColumn = SilaLabChrome.AddColumn(Me.View, "CollectedAt", "وقت الجمع", 120, 105, True)
        collectedColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        collectedColumn.DisplayFormat.FormatString = "yyyy-MM-dd HH:mm"
        SilaLabChrome.AddColumn(Me.View, "SuggestedText", "اقتراح", 70, 60, True)
        Me.Body.Controls.Add(Me.CodeEditor, 0, 0)
        Me.Body.Controls.Add(Me.Grid, 0, 1)
        '
        'Commands
        '
        SilaLabChrome.ConfigureRail(Me.Commands, "Commands", System.Windows.Forms.DockStyle.Bottom)
        SilaLabChrome.ConfigureCommand(Me.BtnPick, "BtnPick", "اختيار", "ربط الرسالة بهذه العينة (Enter أو نقر مزدوج)", "LinkSvg", resources, 100)
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnPick})
        '
        'StatusLabel
        '
        SilaLabChrome.ConfigureStatus(Me.StatusLabel, "StatusLabel", "اختر الأنبوب الذي سُحبت فيه العينة التي حللها الجهاز.")
        '
        'FrmLabTubePicker
        '
        SilaLabChrome.ApplyFormIdentity(Me, "FrmLabTubePicker", "المختبر | اختيار العينة", New System.Drawing.Size(860, 540), New System.Drawing.Size(720, 440))
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        CType(Me.CodeEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.View, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents CodeEditor As DevExpress.XtraEditors.TextEdit
    Friend WithEvents Grid As DevExpress.XtraGrid.GridControl
    Friend WithEvents View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnPick As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
