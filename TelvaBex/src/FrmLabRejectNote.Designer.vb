<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmLabRejectNote
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As Panel
    Friend WithEvents NoteEditor As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents BtnReject As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmLabRejectNote))
        Me.HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        Me.DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Me.Body = New System.Windows.Forms.Panel()
        Me.NoteEditor = New DevExpress.XtraEditors.MemoEdit()
        Me.Commands = New System.Windows.Forms.FlowLayoutPanel()
        Me.BtnReject = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnCancel = New DevExpress.XtraEditors.SimpleButton()
        Me.StatusLabel = New DevExpress.XtraEditors.LabelControl()
        CType(Me.NoteEditor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Body.SuspendLayout()
        Me.Commands.SuspendLayout()
        Me.SuspendLayout()
        '
        'HeaderLabel
        '
        SilaLabChrome.ConfigureHeader(Me.HeaderLabel, "HeaderLabel", "رفض العينة")
        '
        'DescriptionLabel
        '
        SilaLabChrome.ConfigureDescription(Me.DescriptionLabel, "DescriptionLabel", "اكتب ملاحظة عن سبب الرفض. يراها المختبر فقط.")
        '
        'Body
        '
        SilaLabChrome.ConfigureBody(Me.Body, "Body")
        '
        'NoteEditor
        '
        Me.NoteEditor.Name = "NoteEditor"
        Me.NoteEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.NoteEditor.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.NoteEditor.Properties.MaxLength = 500
        Me.NoteEditor.Properties.WordWrap = True
        Me.NoteEditor.Properties.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.NoteEditor.ToolTip = "ملاحظة الرفض (مطلوبة)؛ تظهر على سطر العينة المرفوضة في قائمة المختبر"
        Me.Body.Controls.Add(Me.NoteEditor)
        '
        'Commands
        '
        SilaLabChrome.ConfigureRail(Me.Commands, "Commands", System.Windows.Forms.DockStyle.Bottom)
        '
        'BtnReject
        '
        SilaLabChrome.ConfigureCommand(Me.BtnReject, "BtnReject", "رفض العينة", "رفض العينة وحفظ الملاحظة (Ctrl+Enter)", "RejectSvg", resources, 124)
        '
        'BtnCancel
        '
        SilaLabChrome.ConfigureCommand(Me.BtnCancel, "BtnCancel", "إلغاء", "إغلاق بلا رفض (Esc)", "CloseSvg", resources, 124)
        Me.Commands.Controls.AddRange(New System.Windows.Forms.Control() {Me.BtnReject, Me.BtnCancel})
        '
        'StatusLabel
        '
        SilaLabChrome.ConfigureStatus(Me.StatusLabel, "StatusLabel", "الملاحظة مطلوبة لإتمام الرفض.")
        '
        'FrmLabRejectNote
        '
        SilaLabChrome.ApplyFormIdentity(Me, "FrmLabRejectNote", "المختبر | رفض العينة", New System.Drawing.Size(520, 250), System.Drawing.Size.Empty)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.KeyPreview = True
        Me.Controls.Add(Me.Body)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.Commands)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.HeaderLabel)
        CType(Me.NoteEditor.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Body.ResumeLayout(False)
        Me.Commands.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
