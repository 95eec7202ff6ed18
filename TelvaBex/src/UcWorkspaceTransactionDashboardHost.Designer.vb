<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class UcWorkspaceTransactionDashboardHost
    Inherits DevExpress.XtraEditors.XtraUserControl
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UcWorkspaceTransactionDashboardHost))
        Me.viewsTabs = New DevExpress.XtraTab.XtraTabControl()
        Me.pageInvoices = New DevExpress.XtraTab.XtraTabPage()
        Me.pageStockDocuments = New DevExpress.XtraTab.XtraTabPage()
        Me.pageManufacturing = New DevExpress.XtraTab.XtraTabPage()
        CType(Me.viewsTabs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.viewsTabs.SuspendLayout()
        Me.SuspendLayout()
        '
        'viewsTabs
        '
        Me.viewsTabs.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.viewsTabs.BorderStylePage = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.viewsTabs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.viewsTabs.Location = New System.Drawing.Point(0, 0)
        Me.viewsTabs.Name = "viewsTabs"
        Me.viewsTabs.SelectedTabPage = Me.pageInvoices
        Me.viewsTabs.ShowTabHeader = DevExpress.Utils.DefaultBoolean.[False]
        Me.viewsTabs.Size = New System.Drawing.Size(1280, 720)
        Me.viewsTabs.TabIndex = 0
        Me.viewsTabs.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.pageInvoices, Me.pageStockDocuments, Me.pageManufacturing})
        '
        'pageInvoices
        '
        Me.pageInvoices.ImageOptions.SvgImage = CType(resources.GetObject("pageInvoices.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pageInvoices.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageInvoices.Name = "pageInvoices"
        Me.pageInvoices.Size = New System.Drawing.Size(1278, 718)
        Me.pageInvoices.Text = "Invoices"
        '
        'pageStockDocuments
        '
        Me.pageStockDocuments.ImageOptions.SvgImage = CType(resources.GetObject("pageStockDocuments.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pageStockDocuments.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageStockDocuments.Name = "pageStockDocuments"
        Me.pageStockDocuments.Size = New System.Drawing.Size(1278, 718)
        Me.pageStockDocuments.Text = "Stock Documents"
        '
        'pageManufacturing
        '
        Me.pageManufacturing.ImageOptions.SvgImage = CType(resources.GetObject("pageManufacturing.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.pageManufacturing.ImageOptions.SvgImageSize = New System.Drawing.Size(18, 18)
        Me.pageManufacturing.Name = "pageManufacturing"
        Me.pageManufacturing.Size = New System.Drawing.Size(1278, 718)
        Me.pageManufacturing.Text = "Manufacturing"
        '
        'UcWorkspaceTransactionDashboardHost
        '
        Me.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(249, Byte), Integer))
        Me.Appearance.Options.UseBackColor = True
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.viewsTabs)
        Me.Name = "UcWorkspaceTransactionDashboardHost"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Size = New System.Drawing.Size(1280, 720)
        CType(Me.viewsTabs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.viewsTabs.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents viewsTabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents pageInvoices As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents pageStockDocuments As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents pageManufacturing As DevExpress.XtraTab.XtraTabPage

End Class
