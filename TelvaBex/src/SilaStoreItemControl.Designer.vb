Partial Class SilaStoreItemControl
    Inherits System.Windows.Forms.UserControl

    Friend published As DevExpress.XtraEditors.CheckEdit
    Friend guest As SilaStorePriceChoice, member As SilaStorePriceChoice
    Friend threshold As DevExpress.XtraEditors.SpinEdit
    Friend stockInfo As DevExpress.XtraEditors.LabelControl
    Friend priceInfo As DevExpress.XtraEditors.LabelControl
    Friend imagesButton As SilaStoreCommand
    Friend refreshButton As SilaStoreCommand
    Friend panel As System.Windows.Forms.TableLayoutPanel

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'SilaStoreItemControl
        '
        Me.Name = "SilaStoreItemControl"
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.Size = New System.Drawing.Size(444, 318)
        Dim heights = New Integer() {26, 26, 26, 26, 22, 22}
        '
        'panel
        '
        Me.panel = New System.Windows.Forms.TableLayoutPanel()
        SilaStoreChrome.ConfigurePairs(Me.panel, "StoreItemGrid", 1, 120, heights)
        Me.panel.Padding = New System.Windows.Forms.Padding(6, 4, 6, 0)
        '
        'published
        '
        Me.published = New DevExpress.XtraEditors.CheckEdit() With {.Tag = "CLEAR"}
        SilaStoreChrome.PlaceCheck(Me.panel, Me.published, "StorePublished", "عرض الصنف في المتجر الإلكتروني", 0, 0, 1)
        '
        'guest
        '
        Me.guest = New SilaStorePriceChoice(True) With {.Name = "StoreItemGuestPrice", .Tag = "CLEAR"}
        '
        'member
        '
        Me.member = New SilaStorePriceChoice(True) With {.Name = "StoreItemMemberPrice", .Tag = "CLEAR"}
        '
        'threshold
        '
        Me.threshold = New DevExpress.XtraEditors.SpinEdit() With {.Name = "StoreItemThreshold", .Tag = "CLEAR"}
        Me.threshold.Properties.Buttons.Clear()
        Me.threshold.Properties.Buttons.Add(New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo))
        Me.threshold.Properties.MaxValue = 1000000000D
        Me.threshold.Properties.MinValue = 0D
        Me.threshold.Properties.Increment = 1D
        Me.threshold.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.threshold.Properties.DisplayFormat.FormatString = "0.###"
        Me.threshold.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.threshold.Properties.EditFormat.FormatString = "0.###"
        Me.threshold.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.threshold.Properties.Appearance.Options.UseTextOptions = True
        SilaStoreChrome.PlaceField(Me.panel, "سعر الضيف :", Me.guest, 0, 1, 1)
        SilaStoreChrome.PlaceField(Me.panel, "سعر المسجل :", Me.member, 0, 2, 1)
        SilaStoreChrome.PlaceField(Me.panel, "حد نفاد المتجر :", Me.threshold, 0, 3, 1)
        '
        'stockInfo
        '
        Me.stockInfo = New DevExpress.XtraEditors.LabelControl()
        SilaStoreChrome.ConfigureValue(Me.stockInfo, "StoreItemStock")
        '
        'priceInfo
        '
        Me.priceInfo = New DevExpress.XtraEditors.LabelControl()
        SilaStoreChrome.ConfigureValue(Me.priceInfo, "StoreItemPrice")
        SilaStoreChrome.PlaceField(Me.panel, "المخزون :", Me.stockInfo, 0, 4, 1)
        SilaStoreChrome.PlaceField(Me.panel, "في المتجر :", Me.priceInfo, 0, 5, 1)
        '
        'imagesButton
        '
        Dim cmds As New SilaStoreCommandBar() With {.Name = "StoreItemCommands"}
        Me.imagesButton = New SilaStoreCommand(SilaStoreAction.Images, False)
        Me.refreshButton = New SilaStoreCommand(SilaStoreAction.Refresh, False)
        cmds.Controls.AddRange(New System.Windows.Forms.Control() {Me.refreshButton, Me.imagesButton})
        Me.Controls.Add(Me.panel)
        Me.Controls.Add(cmds)

        Me.ResumeLayout(False)
    End Sub
End Class
