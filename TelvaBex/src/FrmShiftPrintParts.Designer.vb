<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmShiftPrintParts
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmShiftPrintParts))
        Me.MainGroup = New DevExpress.XtraEditors.GroupControl()
        Me.ChkSummary = New DevExpress.XtraEditors.CheckEdit()
        Me.ChkFatora = New DevExpress.XtraEditors.CheckEdit()
        Me.ChkReceiptIn = New DevExpress.XtraEditors.CheckEdit()
        Me.ChkReceiptOut = New DevExpress.XtraEditors.CheckEdit()
        Me.ChkReceiptSettlement = New DevExpress.XtraEditors.CheckEdit()
        Me.ChkSettlement = New DevExpress.XtraEditors.CheckEdit()
        Me.ChkKhazena = New DevExpress.XtraEditors.CheckEdit()
        Me.ChkBankMovement = New DevExpress.XtraEditors.CheckEdit()
        Me.ChkAccountMovement = New DevExpress.XtraEditors.CheckEdit()
        Me.ChkJournalGroup = New DevExpress.XtraEditors.CheckEdit()
        Me.ChkStockGroup = New DevExpress.XtraEditors.CheckEdit()
        Me.ChkItemJard = New DevExpress.XtraEditors.CheckEdit()
        Me.ChkFatoraItems = New DevExpress.XtraEditors.CheckEdit()
        Me.BottomPanel = New DevExpress.XtraEditors.PanelControl()
        Me.BtnOk = New DevExpress.XtraEditors.SimpleButton()
        CType(Me.MainGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainGroup.SuspendLayout()
        CType(Me.ChkSummary.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkFatora.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkReceiptIn.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkReceiptOut.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkReceiptSettlement.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkSettlement.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkKhazena.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkBankMovement.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkAccountMovement.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkJournalGroup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkStockGroup.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkItemJard.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkFatoraItems.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BottomPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BottomPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainGroup
        '
        Me.MainGroup.Controls.Add(Me.ChkSummary)
        Me.MainGroup.Controls.Add(Me.ChkFatora)
        Me.MainGroup.Controls.Add(Me.ChkReceiptIn)
        Me.MainGroup.Controls.Add(Me.ChkReceiptOut)
        Me.MainGroup.Controls.Add(Me.ChkReceiptSettlement)
        Me.MainGroup.Controls.Add(Me.ChkSettlement)
        Me.MainGroup.Controls.Add(Me.ChkKhazena)
        Me.MainGroup.Controls.Add(Me.ChkBankMovement)
        Me.MainGroup.Controls.Add(Me.ChkAccountMovement)
        Me.MainGroup.Controls.Add(Me.ChkJournalGroup)
        Me.MainGroup.Controls.Add(Me.ChkStockGroup)
        Me.MainGroup.Controls.Add(Me.ChkItemJard)
        Me.MainGroup.Controls.Add(Me.ChkFatoraItems)
        Me.MainGroup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MainGroup.Location = New System.Drawing.Point(0, 0)
        Me.MainGroup.Name = "MainGroup"
        Me.MainGroup.Size = New System.Drawing.Size(458, 275)
        Me.MainGroup.TabIndex = 0
        Me.MainGroup.Text = "الأجزاء المطلوب طباعتها"
        '
        'ChkSummary
        '
        Me.ChkSummary.EditValue = True
        Me.ChkSummary.Location = New System.Drawing.Point(266, 40)
        Me.ChkSummary.Name = "ChkSummary"
        Me.ChkSummary.Properties.Appearance.Options.UseTextOptions = True
        Me.ChkSummary.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ChkSummary.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChkSummary.Properties.Caption = "الملخص المالي"
        Me.ChkSummary.Size = New System.Drawing.Size(180, 20)
        Me.ChkSummary.TabIndex = 0
        Me.ChkSummary.Tag = "Summary"
        '
        'ChkFatora
        '
        Me.ChkFatora.Location = New System.Drawing.Point(266, 74)
        Me.ChkFatora.Name = "ChkFatora"
        Me.ChkFatora.Properties.Appearance.Options.UseTextOptions = True
        Me.ChkFatora.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ChkFatora.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChkFatora.Properties.Caption = "حركة الفواتير"
        Me.ChkFatora.Size = New System.Drawing.Size(180, 20)
        Me.ChkFatora.TabIndex = 1
        Me.ChkFatora.Tag = "Fatora"
        '
        'ChkReceiptIn
        '
        Me.ChkReceiptIn.EditValue = True
        Me.ChkReceiptIn.Location = New System.Drawing.Point(266, 108)
        Me.ChkReceiptIn.Name = "ChkReceiptIn"
        Me.ChkReceiptIn.Properties.Appearance.Options.UseTextOptions = True
        Me.ChkReceiptIn.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ChkReceiptIn.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChkReceiptIn.Properties.Caption = "حركة الإيصالات"
        Me.ChkReceiptIn.Size = New System.Drawing.Size(180, 20)
        Me.ChkReceiptIn.TabIndex = 2
        Me.ChkReceiptIn.Tag = "ReceiptIn"
        '
        'ChkReceiptOut
        '
        Me.ChkReceiptOut.Location = New System.Drawing.Point(266, 142)
        Me.ChkReceiptOut.Name = "ChkReceiptOut"
        Me.ChkReceiptOut.Properties.Appearance.Options.UseTextOptions = True
        Me.ChkReceiptOut.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ChkReceiptOut.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChkReceiptOut.Properties.Caption = "حركة المستخدمين"
        Me.ChkReceiptOut.Size = New System.Drawing.Size(180, 20)
        Me.ChkReceiptOut.TabIndex = 3
        Me.ChkReceiptOut.Tag = "ReceiptOut"
        '
        'ChkReceiptSettlement
        '
        Me.ChkReceiptSettlement.EditValue = True
        Me.ChkReceiptSettlement.Location = New System.Drawing.Point(266, 176)
        Me.ChkReceiptSettlement.Name = "ChkReceiptSettlement"
        Me.ChkReceiptSettlement.Properties.Appearance.Options.UseTextOptions = True
        Me.ChkReceiptSettlement.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ChkReceiptSettlement.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChkReceiptSettlement.Properties.Caption = "ملخص الدخل"
        Me.ChkReceiptSettlement.Size = New System.Drawing.Size(180, 20)
        Me.ChkReceiptSettlement.TabIndex = 4
        Me.ChkReceiptSettlement.Tag = "ReceiptSettlement"
        '
        'ChkSettlement
        '
        Me.ChkSettlement.EditValue = True
        Me.ChkSettlement.Location = New System.Drawing.Point(266, 210)
        Me.ChkSettlement.Name = "ChkSettlement"
        Me.ChkSettlement.Properties.Appearance.Options.UseTextOptions = True
        Me.ChkSettlement.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ChkSettlement.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChkSettlement.Properties.Caption = "تحليل تسوية الخزينة"
        Me.ChkSettlement.Size = New System.Drawing.Size(180, 20)
        Me.ChkSettlement.TabIndex = 5
        Me.ChkSettlement.Tag = "Settlement"
        '
        'ChkKhazena
        '
        Me.ChkKhazena.Location = New System.Drawing.Point(12, 40)
        Me.ChkKhazena.Name = "ChkKhazena"
        Me.ChkKhazena.Properties.Appearance.Options.UseTextOptions = True
        Me.ChkKhazena.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ChkKhazena.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChkKhazena.Properties.Caption = "حركة الخزينة"
        Me.ChkKhazena.Size = New System.Drawing.Size(220, 20)
        Me.ChkKhazena.TabIndex = 6
        Me.ChkKhazena.Tag = "Khazena"
        '
        'ChkBankMovement
        '
        Me.ChkBankMovement.Location = New System.Drawing.Point(12, 74)
        Me.ChkBankMovement.Name = "ChkBankMovement"
        Me.ChkBankMovement.Properties.Appearance.Options.UseTextOptions = True
        Me.ChkBankMovement.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ChkBankMovement.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChkBankMovement.Properties.Caption = "حركة المصرف"
        Me.ChkBankMovement.Size = New System.Drawing.Size(220, 20)
        Me.ChkBankMovement.TabIndex = 7
        Me.ChkBankMovement.Tag = "BankMovement"
        '
        'ChkAccountMovement
        '
        Me.ChkAccountMovement.EditValue = True
        Me.ChkAccountMovement.Location = New System.Drawing.Point(12, 108)
        Me.ChkAccountMovement.Name = "ChkAccountMovement"
        Me.ChkAccountMovement.Properties.Appearance.Options.UseTextOptions = True
        Me.ChkAccountMovement.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ChkAccountMovement.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChkAccountMovement.Properties.Caption = "حركة الحسابات"
        Me.ChkAccountMovement.Size = New System.Drawing.Size(220, 20)
        Me.ChkAccountMovement.TabIndex = 8
        Me.ChkAccountMovement.Tag = "AccountMovement"
        '
        'ChkJournalGroup
        '
        Me.ChkJournalGroup.EditValue = True
        Me.ChkJournalGroup.Location = New System.Drawing.Point(12, 142)
        Me.ChkJournalGroup.Name = "ChkJournalGroup"
        Me.ChkJournalGroup.Properties.Appearance.Options.UseTextOptions = True
        Me.ChkJournalGroup.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ChkJournalGroup.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChkJournalGroup.Properties.Caption = "الحركة اليومية المجمعة"
        Me.ChkJournalGroup.Size = New System.Drawing.Size(220, 20)
        Me.ChkJournalGroup.TabIndex = 9
        Me.ChkJournalGroup.Tag = "JournalGroup"
        '
        'ChkStockGroup
        '
        Me.ChkStockGroup.EditValue = True
        Me.ChkStockGroup.Location = New System.Drawing.Point(12, 176)
        Me.ChkStockGroup.Name = "ChkStockGroup"
        Me.ChkStockGroup.Properties.Appearance.Options.UseTextOptions = True
        Me.ChkStockGroup.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ChkStockGroup.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChkStockGroup.Properties.Caption = "حركة المخزون المجمعة"
        Me.ChkStockGroup.Size = New System.Drawing.Size(220, 20)
        Me.ChkStockGroup.TabIndex = 10
        Me.ChkStockGroup.Tag = "StockGroup"
        '
        'ChkItemJard
        '
        Me.ChkItemJard.Location = New System.Drawing.Point(12, 210)
        Me.ChkItemJard.Name = "ChkItemJard"
        Me.ChkItemJard.Properties.Appearance.Options.UseTextOptions = True
        Me.ChkItemJard.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ChkItemJard.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChkItemJard.Properties.Caption = "تسويات جردية"
        Me.ChkItemJard.Size = New System.Drawing.Size(220, 20)
        Me.ChkItemJard.TabIndex = 11
        Me.ChkItemJard.Tag = "ItemJard"
        '
        'ChkFatoraItems
        '
        Me.ChkFatoraItems.Location = New System.Drawing.Point(12, 244)
        Me.ChkFatoraItems.Name = "ChkFatoraItems"
        Me.ChkFatoraItems.Properties.Appearance.Options.UseTextOptions = True
        Me.ChkFatoraItems.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.ChkFatoraItems.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.ChkFatoraItems.Properties.Caption = "حركة أصناف الفواتير"
        Me.ChkFatoraItems.Size = New System.Drawing.Size(220, 20)
        Me.ChkFatoraItems.TabIndex = 12
        Me.ChkFatoraItems.Tag = "FatoraItems"
        '
        'BottomPanel
        '
        Me.BottomPanel.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.BottomPanel.Controls.Add(Me.BtnOk)
        Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomPanel.Location = New System.Drawing.Point(0, 275)
        Me.BottomPanel.Name = "BottomPanel"
        Me.BottomPanel.Size = New System.Drawing.Size(458, 52)
        Me.BottomPanel.TabIndex = 1
        '
        'BtnOk
        '
        Me.BtnOk.Appearance.Options.UseTextOptions = True
        Me.BtnOk.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.BtnOk.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.BtnOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnOk.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnOk.ImageOptions.SvgImage = CType(resources.GetObject("BtnOk.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnOk.Location = New System.Drawing.Point(398, 0)
        Me.BtnOk.Name = "BtnOk"
        Me.BtnOk.Size = New System.Drawing.Size(60, 52)
        Me.BtnOk.TabIndex = 0
        Me.BtnOk.ToolTip = "طباعة"
        '
        'FrmShiftPrintParts
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(458, 327)
        Me.Controls.Add(Me.MainGroup)
        Me.Controls.Add(Me.BottomPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmShiftPrintParts"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.RightToLeftLayout = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "اختيار أجزاء تقرير الوردية"
        CType(Me.MainGroup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainGroup.ResumeLayout(False)
        CType(Me.ChkSummary.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkFatora.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkReceiptIn.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkReceiptOut.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkReceiptSettlement.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkSettlement.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkKhazena.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkBankMovement.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkAccountMovement.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkJournalGroup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkStockGroup.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkItemJard.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkFatoraItems.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BottomPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BottomPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents MainGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ChkSummary As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChkFatora As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChkReceiptIn As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChkReceiptOut As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChkReceiptSettlement As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChkSettlement As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChkKhazena As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChkBankMovement As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChkAccountMovement As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChkJournalGroup As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChkStockGroup As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChkItemJard As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ChkFatoraItems As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents BottomPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnOk As DevExpress.XtraEditors.SimpleButton
End Class
