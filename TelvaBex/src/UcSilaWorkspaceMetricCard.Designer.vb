<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UcSilaWorkspaceMetricCard
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        pnlCard = New DevExpress.XtraEditors.PanelControl()
        metricLayout = New TableLayoutPanel()
        lblCaption = New DevExpress.XtraEditors.LabelControl()
        lblValue = New DevExpress.XtraEditors.LabelControl()
        lblComparison = New DevExpress.XtraEditors.LabelControl()
        lblUnit = New DevExpress.XtraEditors.LabelControl()
        pnlAccent = New DevExpress.XtraEditors.PanelControl()
        CType(pnlCard, ComponentModel.ISupportInitialize).BeginInit()
        pnlCard.SuspendLayout()
        metricLayout.SuspendLayout()
        CType(pnlAccent, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' pnlCard
        ' 
        pnlCard.Appearance.BackColor = Color.White
        pnlCard.Appearance.BorderColor = Color.FromArgb(CByte(224), CByte(229), CByte(235))
        pnlCard.Appearance.Options.UseBackColor = True
        pnlCard.Appearance.Options.UseBorderColor = True
        pnlCard.Controls.Add(metricLayout)
        pnlCard.Controls.Add(pnlAccent)
        pnlCard.Dock = DockStyle.Fill
        pnlCard.Name = "pnlCard"
        pnlCard.Padding = New Padding(10, 4, 10, 4)
        pnlCard.Size = New Size(190, 118)
        pnlCard.TabIndex = 0
        ' 
        ' metricLayout
        ' 
        metricLayout.ColumnCount = 1
        metricLayout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        metricLayout.Controls.Add(lblCaption, 0, 0)
        metricLayout.Controls.Add(lblValue, 0, 1)
        metricLayout.Controls.Add(lblComparison, 0, 2)
        metricLayout.Controls.Add(lblUnit, 0, 3)
        metricLayout.Dock = DockStyle.Fill
        metricLayout.Location = New Point(12, 6)
        metricLayout.Margin = New Padding(0)
        metricLayout.Name = "metricLayout"
        metricLayout.RowCount = 4
        metricLayout.RowStyles.Add(New RowStyle(SizeType.Absolute, 34F))
        metricLayout.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        metricLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        metricLayout.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        metricLayout.Size = New Size(166, 106)
        metricLayout.TabIndex = 0
        ' 
        ' lblCaption
        ' 
        lblCaption.Appearance.Font = New Font("Segoe UI", 9F)
        lblCaption.Appearance.ForeColor = Color.FromArgb(CByte(91), CByte(103), CByte(119))
        lblCaption.Appearance.Options.UseFont = True
        lblCaption.Appearance.Options.UseForeColor = True
        lblCaption.Appearance.Options.UseTextOptions = True
        lblCaption.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        lblCaption.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        lblCaption.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        lblCaption.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        lblCaption.Dock = DockStyle.Fill
        lblCaption.Margin = New Padding(0)
        lblCaption.Name = "lblCaption"
        lblCaption.TabIndex = 0
        lblCaption.Text = "المؤشر"
        ' 
        ' lblValue
        ' 
        lblValue.Appearance.Font = New Font("Segoe UI", 16F, FontStyle.Bold)
        lblValue.Appearance.ForeColor = Color.FromArgb(CByte(29), CByte(75), CByte(118))
        lblValue.Appearance.Options.UseFont = True
        lblValue.Appearance.Options.UseForeColor = True
        lblValue.Appearance.Options.UseTextOptions = True
        lblValue.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        lblValue.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        lblValue.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        lblValue.Dock = DockStyle.Fill
        lblValue.Margin = New Padding(0)
        lblValue.Name = "lblValue"
        lblValue.TabIndex = 1
        lblValue.Text = "—"
        ' 
        ' lblComparison
        ' 
        lblComparison.Appearance.Font = New Font("Segoe UI", 8F)
        lblComparison.Appearance.ForeColor = Color.FromArgb(CByte(91), CByte(103), CByte(119))
        lblComparison.Appearance.Options.UseFont = True
        lblComparison.Appearance.Options.UseForeColor = True
        lblComparison.Appearance.Options.UseTextOptions = True
        lblComparison.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        lblComparison.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        lblComparison.Appearance.TextOptions.WordWrap = DevExpress.Utils.WordWrap.Wrap
        lblComparison.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        lblComparison.Dock = DockStyle.Fill
        lblComparison.Margin = New Padding(0)
        lblComparison.Name = "lblComparison"
        lblComparison.TabIndex = 2
        lblComparison.Text = ""
        ' 
        ' lblUnit
        ' 
        lblUnit.Appearance.Font = New Font("Segoe UI", 8F)
        lblUnit.Appearance.ForeColor = Color.FromArgb(CByte(126), CByte(137), CByte(151))
        lblUnit.Appearance.Options.UseFont = True
        lblUnit.Appearance.Options.UseForeColor = True
        lblUnit.Appearance.Options.UseTextOptions = True
        lblUnit.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        lblUnit.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        lblUnit.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None
        lblUnit.Dock = DockStyle.Fill
        lblUnit.Margin = New Padding(0)
        lblUnit.Name = "lblUnit"
        lblUnit.TabIndex = 3
        ' 
        ' pnlAccent
        ' 
        pnlAccent.Appearance.BackColor = Color.FromArgb(CByte(18), CByte(142), CByte(116))
        pnlAccent.Appearance.Options.UseBackColor = True
        pnlAccent.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        pnlAccent.Dock = DockStyle.Right
        pnlAccent.Name = "pnlAccent"
        pnlAccent.TabIndex = 1
        pnlAccent.Width = 3
        ' 
        ' UcSilaWorkspaceMetricCard
        ' 
        Appearance.BackColor = Color.Transparent
        Appearance.Options.UseBackColor = True
        Controls.Add(pnlCard)
        MinimumSize = New Size(0, 118)
        Name = "UcSilaWorkspaceMetricCard"
        RightToLeft = RightToLeft.Yes
        Size = New Size(190, 118)
        CType(pnlCard, ComponentModel.ISupportInitialize).EndInit()
        pnlCard.ResumeLayout(False)
        metricLayout.ResumeLayout(False)
        CType(pnlAccent, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

    Friend WithEvents pnlCard As DevExpress.XtraEditors.PanelControl
    Friend WithEvents metricLayout As TableLayoutPanel
    Friend WithEvents lblValue As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblComparison As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblUnit As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblCaption As DevExpress.XtraEditors.LabelControl
    Friend WithEvents pnlAccent As DevExpress.XtraEditors.PanelControl

End Class
