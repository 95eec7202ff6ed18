<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmShiftJoin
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmShiftJoin))
        Me.MainGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ShiftList = New DevExpress.XtraEditors.ListBoxControl()
        Me.LblInfo = New DevExpress.XtraEditors.LabelControl()
        Me.BottomPanel = New DevExpress.XtraEditors.PanelControl()
        Me.BtnOpenNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnJoin = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.MainGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainGroup.SuspendLayout()
        CType(Me.ShiftList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BottomPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BottomPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainGroup
        '
        Me.MainGroup.Controls.Add(Me.ShiftList)
        Me.MainGroup.Controls.Add(Me.LblInfo)
        Me.MainGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainGroup.Location = New System.Drawing.Point(0, 0)
        Me.MainGroup.Name = "MainGroup"
        Me.MainGroup.Size = New System.Drawing.Size(640, 362)
        Me.MainGroup.TabIndex = 0
        Me.MainGroup.Text = "الدخول في وردية مفتوحة"
        '
        'ShiftList
        '
        Me.ShiftList.Appearance.Options.UseTextOptions = True
        Me.ShiftList.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ShiftList.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ShiftList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ShiftList.Location = New System.Drawing.Point(2, 57)
        Me.ShiftList.Name = "ShiftList"
        Me.ShiftList.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ShiftList.Size = New System.Drawing.Size(636, 303)
        Me.ShiftList.TabIndex = 1
        '
        'LblInfo
        '
        Me.LblInfo.Appearance.Options.UseTextOptions = True
        Me.LblInfo.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.LblInfo.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.LblInfo.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        Me.LblInfo.Dock = System.Windows.Forms.DockStyle.Top
        Me.LblInfo.Location = New System.Drawing.Point(2, 22)
        Me.LblInfo.Name = "LblInfo"
        Me.LblInfo.Size = New System.Drawing.Size(636, 35)
        Me.LblInfo.TabIndex = 0
        Me.LblInfo.Text = "اختر وردية مفتوحة للدخول إليها، أو افتح وردية جديدة إذا كانت لديك الصلاحية."
        '
        'BottomPanel
        '
        Me.BottomPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BottomPanel.Controls.Add(Me.BtnOpenNew)
        Me.BottomPanel.Controls.Add(Me.BtnJoin)
        Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomPanel.Location = New System.Drawing.Point(0, 362)
        Me.BottomPanel.Name = "BottomPanel"
        Me.BottomPanel.Size = New System.Drawing.Size(640, 52)
        Me.BottomPanel.TabIndex = 1
        '
        'BtnOpenNew
        '
        Me.BtnOpenNew.Appearance.Options.UseTextOptions = True
        Me.BtnOpenNew.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnOpenNew.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnOpenNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnOpenNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnOpenNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnOpenNew.Location = New System.Drawing.Point(397, 0)
        Me.BtnOpenNew.Name = "BtnOpenNew"
        Me.BtnOpenNew.Size = New System.Drawing.Size(123, 52)
        Me.BtnOpenNew.TabIndex = 1
        Me.BtnOpenNew.Text = "فتح وردية جديدة"
        '
        'BtnJoin
        '
        Me.BtnJoin.Appearance.Options.UseTextOptions = True
        Me.BtnJoin.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnJoin.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnJoin.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnJoin.ImageOptions.SvgImage = CType(resources.GetObject("BtnJoin.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnJoin.Location = New System.Drawing.Point(520, 0)
        Me.BtnJoin.Name = "BtnJoin"
        Me.BtnJoin.Size = New System.Drawing.Size(120, 52)
        Me.BtnJoin.TabIndex = 0
        Me.BtnJoin.Text = "دخول الوردية"
        '
        'FrmShiftJoin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(640, 414)
        Me.Controls.Add(Me.MainGroup)
        Me.Controls.Add(Me.BottomPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.IconOptions.ShowIcon = False
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmShiftJoin"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "الدخول في وردية مفتوحة"
        CType(Me.MainGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainGroup.ResumeLayout(False)
        CType(Me.ShiftList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BottomPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BottomPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents MainGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LblInfo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ShiftList As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents BottomPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnJoin As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnOpenNew As DevExpress.XtraEditors.SimpleButton
End Class
