<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UcVelratoWorkspacePagerBar
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UcVelratoWorkspacePagerBar))
        Me.tablePager = New DevExpress.Utils.Layout.TablePanel()
        Me.lblRows = New DevExpress.XtraEditors.LabelControl()
        Me.flowButtons = New System.Windows.Forms.FlowLayoutPanel()
        Me.btnFirst = New DevExpress.XtraEditors.SimpleButton()
        Me.btnPrevious = New DevExpress.XtraEditors.SimpleButton()
        Me.lblPage = New DevExpress.XtraEditors.LabelControl()
        Me.btnNext = New DevExpress.XtraEditors.SimpleButton()
        Me.btnLast = New DevExpress.XtraEditors.SimpleButton()
        Me.searchRows = New DevExpress.XtraEditors.SearchControl()
        Me.searchDelay = New System.Windows.Forms.Timer(Me.components)
        CType(Me.tablePager, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tablePager.SuspendLayout()
        Me.flowButtons.SuspendLayout()
        CType(Me.searchRows.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tablePager
        '
        Me.tablePager.Columns.AddRange(New DevExpress.Utils.Layout.TablePanelColumn() {New DevExpress.Utils.Layout.TablePanelColumn(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 1.0!), New DevExpress.Utils.Layout.TablePanelColumn(DevExpress.Utils.Layout.TablePanelEntityStyle.Absolute, 420.0!), New DevExpress.Utils.Layout.TablePanelColumn(DevExpress.Utils.Layout.TablePanelEntityStyle.Absolute, 260.0!)})
        Me.tablePager.Controls.Add(Me.lblRows)
        Me.tablePager.Controls.Add(Me.flowButtons)
        Me.tablePager.Controls.Add(Me.searchRows)
        Me.tablePager.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tablePager.Name = "tablePager"
        Me.tablePager.Padding = New System.Windows.Forms.Padding(8, 4, 8, 4)
        Me.tablePager.Rows.Add(New DevExpress.Utils.Layout.TablePanelRow(DevExpress.Utils.Layout.TablePanelEntityStyle.Relative, 1.0!))
        '
        'lblRows
        '
        Me.tablePager.SetColumn(Me.lblRows, 0)
        Me.tablePager.SetRow(Me.lblRows, 0)
        Me.lblRows.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblRows.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Near
        Me.lblRows.Appearance.Options.UseTextOptions = True
        Me.lblRows.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblRows.Name = "lblRows"
        Me.lblRows.TabIndex = 0
        Me.lblRows.Text = "إجمالي السجلات: 0"
        '
        'flowButtons
        '
        Me.tablePager.SetColumn(Me.flowButtons, 1)
        Me.tablePager.SetRow(Me.flowButtons, 0)
        Me.flowButtons.Controls.Add(Me.btnFirst)
        Me.flowButtons.Controls.Add(Me.btnPrevious)
        Me.flowButtons.Controls.Add(Me.lblPage)
        Me.flowButtons.Controls.Add(Me.btnNext)
        Me.flowButtons.Controls.Add(Me.btnLast)
        Me.flowButtons.Dock = System.Windows.Forms.DockStyle.Fill
        Me.flowButtons.FlowDirection = System.Windows.Forms.FlowDirection.LeftToRight
        Me.flowButtons.Name = "flowButtons"
        Me.flowButtons.TabIndex = 1
        Me.flowButtons.WrapContents = False
        '
        'btnFirst
        '
        Me.btnFirst.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.btnFirst.ImageOptions.SvgImage = CType(resources.GetObject("btnFirst.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnFirst.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btnFirst.Name = "btnFirst"
        Me.btnFirst.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnFirst.Size = New System.Drawing.Size(54, 28)
        Me.btnFirst.TabIndex = 0
        Me.btnFirst.ToolTip = "الصفحة الأولى"
        '
        'btnPrevious
        '
        Me.btnPrevious.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.btnPrevious.ImageOptions.SvgImage = CType(resources.GetObject("btnPrevious.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnPrevious.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btnPrevious.Name = "btnPrevious"
        Me.btnPrevious.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnPrevious.Size = New System.Drawing.Size(54, 28)
        Me.btnPrevious.TabIndex = 1
        Me.btnPrevious.ToolTip = "الصفحة السابقة"
        '
        'lblPage
        '
        Me.lblPage.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        Me.lblPage.Size = New System.Drawing.Size(120, 28)
        Me.lblPage.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.lblPage.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.lblPage.Appearance.Options.UseTextOptions = True
        Me.lblPage.Name = "lblPage"
        Me.lblPage.Text = "صفحة 1 / 1"
        Me.lblPage.TabIndex = 2
        '
        'btnNext
        '
        Me.btnNext.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.btnNext.ImageOptions.SvgImage = CType(resources.GetObject("btnNext.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnNext.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnNext.Size = New System.Drawing.Size(54, 28)
        Me.btnNext.TabIndex = 3
        Me.btnNext.ToolTip = "الصفحة التالية"
        '
        'btnLast
        '
        Me.btnLast.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.btnLast.ImageOptions.SvgImage = CType(resources.GetObject("btnLast.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.btnLast.ImageOptions.SvgImageSize = New System.Drawing.Size(16, 16)
        Me.btnLast.Name = "btnLast"
        Me.btnLast.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.btnLast.Size = New System.Drawing.Size(54, 28)
        Me.btnLast.TabIndex = 4
        Me.btnLast.ToolTip = "الصفحة الأخيرة"
        '
        'searchRows
        '
        Me.tablePager.SetColumn(Me.searchRows, 2)
        Me.tablePager.SetRow(Me.searchRows, 0)
        Me.searchRows.Dock = System.Windows.Forms.DockStyle.Fill
        Me.searchRows.Name = "searchRows"
        Me.searchRows.Properties.NullValuePrompt = "بحث في كل السجلات..."
        Me.searchRows.Properties.ShowClearButton = True
        Me.searchRows.TabIndex = 2
        '
        'searchDelay
        '
        Me.searchDelay.Interval = 300
        '
        'UcVelratoWorkspacePagerBar
        '
        Me.Appearance.BackColor = System.Drawing.Color.White
        Me.Appearance.Options.UseBackColor = True
        Me.Controls.Add(Me.tablePager)
        Me.Name = "UcVelratoWorkspacePagerBar"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Size = New System.Drawing.Size(1180, 44)
        CType(Me.tablePager, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tablePager.ResumeLayout(False)
        Me.flowButtons.ResumeLayout(False)
        CType(Me.searchRows.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tablePager As DevExpress.Utils.Layout.TablePanel
    Friend WithEvents lblRows As DevExpress.XtraEditors.LabelControl
    Friend WithEvents flowButtons As FlowLayoutPanel
    Friend WithEvents btnFirst As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnPrevious As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents lblPage As DevExpress.XtraEditors.LabelControl
    Friend WithEvents btnNext As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btnLast As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents searchRows As DevExpress.XtraEditors.SearchControl
    Friend WithEvents searchDelay As Timer
End Class
