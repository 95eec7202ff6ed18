<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPartyControlPick
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPartyControlPick))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.Grid = New DevExpress.XtraGrid.GridControl()
        Me.View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnPick = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.View, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        SilaLabChrome.ConfigureHeader(Me.HeaderLabel, "HeaderLabel", "اختيار الحساب الإجمالي")
        '
        'DescriptionLabel
        '
        SilaLabChrome.ConfigureDescription(Me.DescriptionLabel, "DescriptionLabel", "اختر حساب البطاقة أو الحساب الإجمالي الذي تريد إضافة حساب تحليلي تحته.")
        '
        'Body
        '
        SilaLabChrome.ConfigureBody(Me.Body, "Body")
        '
        'Grid
        '
        SilaLabChrome.ConfigureGrid(Me.Grid, Me.View, "Grid", "View", True)
        '
        'View
        '
        SilaLabChrome.AddColumn(Me.View, "Caption", "الحساب", 300, 160, True)
        SilaLabChrome.AddColumn(Me.View, "TypeCaption", "النوع", 110, 80, True)
        SilaLabChrome.AddColumn(Me.View, "Detail", "ملاحظة", 200, 100, True)
        '
        'Body.Controls
        '
        Me.Body.Controls.Add(Me.Grid)
        '
        'Commands
        '
        SilaLabChrome.ConfigureRail(Me.Commands, "Commands", System.Windows.Forms.DockStyle.Bottom)
        '
        'BtnPick
        '
        SilaLabChrome.ConfigureCommand(Me.BtnPick, "BtnPick", "اختيار", "اختيار الحساب المحدد (Enter أو نقر مزدوج)", "PickSvg", resources, 100)
        '
        'Commands.Controls
        '
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnPick})
        '
        'StatusLabel
        '
        SilaLabChrome.ConfigureStatus(Me.StatusLabel, "StatusLabel", "")
        '
        'FrmPartyControlPick
        '
        SilaLabChrome.ApplyFormIdentity(Me, "FrmPartyControlPick", "الأستاذ المساعد | اختيار الحساب", New System.Drawing.Size(640, 400), New System.Drawing.Size(560, 340))
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.View, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As Panel
    Friend WithEvents Grid As DevExpress.XtraGrid.GridControl
    Friend WithEvents View As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents BtnPick As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
End Class
