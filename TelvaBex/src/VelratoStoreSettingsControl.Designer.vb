Imports System.ComponentModel
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors

Partial Class VelratoStoreSettingsControl
    Inherits UserControl

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso menuComponents IsNot Nothing Then
            menuComponents.Dispose()
        End If

        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()

        Me.SuspendLayout()
        Me.Font = New Drawing.Font("Segoe UI", 9.0!)
        Me.AutoScaleDimensions = New Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = AutoScaleMode.Font
        Me.Name = "VelratoStoreSettingsControl"
        Me.Dock = DockStyle.Fill
        Me.RightToLeft = RightToLeft.Yes
        Me.Size = New Drawing.Size(900, 460)

        body = New Panel With {.Name = "StoreBody", .Dock = DockStyle.Fill, .AutoScroll = True, .Padding = New Padding(0, 2, 0, 2)}

        statusLine = New LabelControl() With {.Name = "StoreStatus"}
        SilaStoreChrome.ConfigureStatus(statusLine, "StoreStatus", "")

        commandBar = New SilaStoreCommandBar() With {.Name = "StoreCommands"}
        setupButton = New SilaStoreCommand(SilaStoreAction.Setup, False)
        saveButton = New SilaStoreCommand(SilaStoreAction.SaveSettings, False)
        healthButton = New SilaStoreCommand(SilaStoreAction.Health, False)
        ordersButton = New SilaStoreCommand(SilaStoreAction.Orders, False)
        bulkButton = New SilaStoreCommand(SilaStoreAction.Bulk, False)
        moreButton = New SilaStoreCommand(SilaStoreAction.More, False)
        commandBar.Controls.AddRange({moreButton, bulkButton, ordersButton, healthButton, saveButton, setupButton})

        menuComponents = New Container()
        menuManager = New BarManager(menuComponents) With {.Form = Me, .RightToLeft = DevExpress.Utils.DefaultBoolean.True}
        moreMenu = New PopupMenu(menuComponents) With {.Manager = menuManager}
        policiesItem = New SilaStoreMenuItem(SilaStoreAction.Policies)
        sqlAccountItem = New SilaStoreMenuItem(SilaStoreAction.SqlAccount)
        retryItem = New SilaStoreMenuItem(SilaStoreAction.Retry)
        syncItem = New SilaStoreMenuItem(SilaStoreAction.Sync)
        importItem = New SilaStoreMenuItem(SilaStoreAction.Import)
        upgradeItem = New SilaStoreMenuItem(SilaStoreAction.Upgrade)
        logItem = New SilaStoreMenuItem(SilaStoreAction.Log)
        helpItem = New SilaStoreMenuItem(SilaStoreAction.Help)
        menuManager.Items.AddRange({policiesItem, sqlAccountItem, retryItem, syncItem, importItem, upgradeItem, logItem, helpItem})
        moreMenu.AddItems({policiesItem, sqlAccountItem, retryItem, syncItem, importItem, upgradeItem, logItem, helpItem})
        moreMenu.ItemLinks(2).BeginGroup = True : moreMenu.ItemLinks(4).BeginGroup = True : moreMenu.ItemLinks(6).BeginGroup = True

        Dim widths = {32, 32, 32}
        connectionGroup = New GroupControl()
        SilaStoreChrome.ConfigureGroup(connectionGroup, "StoreConnectionGroup", "الربط بالمتجر (من صفحة الموصل في لوحة المتجر)", widths)
        Dim connectionGrid = New TableLayoutPanel()
        SilaStoreChrome.ConfigurePairs(connectionGrid, "StoreConnectionGrid", 2, 165, widths)
        endpoint = New TextEdit()
        SilaStoreChrome.ConfigureText(endpoint, "StoreEndpoint", "mystore.shop.example", True, False)
        endpoint.ToolTip = "اكتب نطاق متجرك فقط، ويكمل سيلا رابط الاستقبال وحده عند مغادرة الخانة. ويمكن لصق صفحة الموصل كلها هنا فتتوزع القيم الثلاث."
        SilaStoreChrome.PlaceField(connectionGrid, "نطاق المتجر :", endpoint, 0, 0, 2)
        key = New TextEdit()
        SilaStoreChrome.ConfigureText(key, "StoreKeyId", "Key ID", True, False)
        SilaStoreChrome.PlaceField(connectionGrid, "معرف الموصل :", key, 0, 1, 1)
        secret = New TextEdit()
        SilaStoreChrome.ConfigureText(secret, "StoreSecret", "اتركه فارغًا للإبقاء على المفتاح المحفوظ", True, False)
        secret.Properties.UseSystemPasswordChar = True
        secret.ToolTip = "يُحفظ مشفرًا على هذا الجهاز؛ الإرسال يعمل من خدمات سيلا على الجهاز الرئيسي فقط."
        SilaStoreChrome.PlaceField(connectionGrid, "مفتاح التوقيع :", secret, 1, 1, 1)
        integrationEnabled = New ToggleSwitch()
        SilaStoreChrome.PlaceToggle(connectionGrid, integrationEnabled, "StoreEnabled", "تفعيل التكامل مع المتجر", 0, 2)
        allowLocal = New ToggleSwitch()
        SilaStoreChrome.PlaceToggle(connectionGrid, allowLocal, "StoreAllowLocalHttp", "متجر تجريبي على هذا الجهاز (http محلي فقط)", 1, 2)
        connectionGroup.Controls.Add(connectionGrid)

        Dim pairWidths = {32, 32, 32, 32}
        salesGroup = New GroupControl()
        SilaStoreChrome.ConfigureGroup(salesGroup, "StoreSalesGroup", "الدفاتر والمخزن والحساب والأسعار الافتراضية", pairWidths)
        Dim salesGrid = New TableLayoutPanel()
        SilaStoreChrome.ConfigurePairs(salesGrid, "StoreSalesGrid", 2, 165, pairWidths)
        store = New SilaStoreChoice() With {.Name = "StoreWarehouse"}
        SilaStoreChrome.PlaceField(salesGrid, "مخزن المتجر :", store, 0, 0, 1)
        sales = New SilaStoreChoice() With {.Name = "StoreSalesBook"}
        SilaStoreChrome.PlaceField(salesGrid, "دفتر المبيعات :", sales, 1, 0, 1)
        preliminary = New SilaStoreChoice() With {.Name = "StorePreliminaryBook"}
        SilaStoreChrome.PlaceField(salesGrid, "دفتر المبدئيات :", preliminary, 0, 1, 1)
        account = New VelratoStoreLookup() With {.Name = "StoreGuestAccount"}
        SilaStoreChrome.PlaceField(salesGrid, "حساب ضيف المتجر :", account, 1, 1, 1)
        guest = New SilaStorePriceChoice(False) With {.Name = "StoreGuestPrice"}
        SilaStoreChrome.PlaceField(salesGrid, "سعر الضيف الافتراضي :", guest, 0, 2, 1)
        member = New SilaStorePriceChoice(False) With {.Name = "StoreMemberPrice"}
        SilaStoreChrome.PlaceField(salesGrid, "سعر المسجل الافتراضي :", member, 1, 2, 1)
        shipping = New VelratoStoreLookup() With {.Name = "StoreShippingItem", .IsItem = True}
        SilaStoreChrome.PlaceField(salesGrid, "صنف رسوم الشحن :", shipping, 0, 3, 1)
        bootstrap = New ToggleSwitch()
        SilaStoreChrome.PlaceToggle(salesGrid, bootstrap, "StoreBootstrap", "تمت مطابقة الأصناف المنشورة مع المتجر", 1, 3)
        salesGroup.Controls.Add(salesGrid)

        body.Controls.Add(salesGroup)
        body.Controls.Add(connectionGroup)
        Me.Controls.Add(body)
        Me.Controls.Add(statusLine)
        Me.Controls.Add(commandBar)

        Me.ResumeLayout(False)
    End Sub

    Friend body As Panel
    Friend statusLine As LabelControl
    Friend connectionGroup As GroupControl
    Friend salesGroup As GroupControl
    Friend commandBar As SilaStoreCommandBar
    Friend saveButton As SilaStoreCommand
    Friend ordersButton As SilaStoreCommand
    Friend bulkButton As SilaStoreCommand
    Friend moreButton As SilaStoreCommand
    Friend setupButton As SilaStoreCommand
    Friend healthButton As SilaStoreCommand
    Friend moreMenu As PopupMenu
    Private menuManager As BarManager
    Friend policiesItem As SilaStoreMenuItem
    Friend retryItem As SilaStoreMenuItem
    Friend syncItem As SilaStoreMenuItem
    Friend importItem As SilaStoreMenuItem
    Friend upgradeItem As SilaStoreMenuItem
    Friend sqlAccountItem As SilaStoreMenuItem
    Friend logItem As SilaStoreMenuItem
    Friend helpItem As SilaStoreMenuItem
    Private menuComponents As IContainer
    Friend integrationEnabled As ToggleSwitch
    Friend bootstrap As ToggleSwitch
    Friend allowLocal As ToggleSwitch
    Friend endpoint As TextEdit
    Friend key As TextEdit
    Friend secret As TextEdit
    Friend store, preliminary, sales As SilaStoreChoice
    Friend account, shipping As VelratoStoreLookup
    Friend guest, member As SilaStorePriceChoice
End Class
