' Lets a user with the right permissions view and edit the store integration settings, and opens
' the related store tools. The constructor wires every button and menu item to an action wrapped
' in SilaStoreDesktop.TryAction, and most actions call Build again afterwards. Build checks
' whether the store is ready and what the user may do, shows or hides commands to match, and fills
' the editors from repo.Settings(). It also records the loaded values in the loaded* fields.
' SaveSettings compares the editors with those fields, so it writes connection, bootstrap and
' enabled changes only when they differ, and then calls Build to take a new snapshot.
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Public Class VelratoStoreSettingsControl

    Private ReadOnly repo As VelratoStoreRepository

    ''' <summary>
    ''' Values as Build last loaded them; SaveSettings compares against these to skip unchanged
    ''' writes. loadedKey stays Guid.Empty until Build reaches the settings step.
    ''' </summary>
    Private loadedEndpoint As String = ""
    Private loadedKey As Guid
    Private loadedAllowLocal, loadedBootstrap, loadedEnabled As Boolean

    ''' <summary>
    ''' Only creates the designer components; repo stays Nothing and no handlers are attached, so no
    ''' button does anything.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(repository As VelratoStoreRepository)
        Me.New()
        ' Runs before repo is stored or any handler is attached, so if it throws, the control is
        ' left with no behaviour.
        VelratoStoreAvailability.RequireAvailable()
        repo = repository
        AddHandler Load, Sub() SilaStoreDesktop.TryAction(AddressOf Build)
        AddHandler saveButton.Click, Sub() SilaStoreDesktop.TryAction(AddressOf SaveSettings)
        ' After the wizard closes, Build runs again so visibility, editors and status text reflect
        ' what the wizard changed.
        AddHandler setupButton.Click, Sub() SilaStoreDesktop.TryAction(Sub()
                                                                           FrmStoreSetupWizard.Run(FindForm(), repo)
                                                                           Build()
                                                                       End Sub)
        AddHandler healthButton.Click, Sub() SilaStoreDesktop.TryAction(Sub()
                                                                            ' The health button, the SQL account item and the
                                                                            ' log item open the same dialog, passing 0, 1 and 2
                                                                            ' respectively.
                                                                            FrmStoreHealth.Run(FindForm(), repo, 0)
                                                                            Build()
                                                                        End Sub)
        AddHandler ordersButton.Click, Sub() SilaStoreDesktop.TryAction(Sub() SilaStoreDesktop.Orders(FindForm(), repo))
        AddHandler bulkButton.Click, Sub() SilaStoreDesktop.TryAction(Sub() SilaStoreDesktop.Bulk(FindForm(), repo))
        ' Places the popup at the button's bottom-left corner, converted to screen coordinates.
        AddHandler moreButton.Click, Sub() moreMenu.ShowPopup(moreButton.PointToScreen(New Point(0, moreButton.Height)))
        AddHandler policiesItem.ItemClick, Sub() SilaStoreDesktop.TryAction(Sub() SilaStoreDesktop.Policies(FindForm(), repo, 0))
        AddHandler sqlAccountItem.ItemClick, Sub() SilaStoreDesktop.TryAction(Sub() FrmStoreHealth.Run(FindForm(), repo, 1))
        AddHandler logItem.ItemClick, Sub() SilaStoreDesktop.TryAction(Sub() FrmStoreHealth.Run(FindForm(), repo, 2))
        AddHandler retryItem.ItemClick, Sub() SilaStoreDesktop.TryAction(Sub()
                                                                              repo.RetryAndSync(False)
                                                                              XtraMessageBox.Show(Me, "أعيدت المهام المتعثرة إلى قائمة الانتظار.", "المتجر")
                                                                          End Sub)
        AddHandler syncItem.ItemClick, Sub() SilaStoreDesktop.TryAction(Sub()
                                                                            ' Same call as the retry item, but with True instead
                                                                            ' of False, and a different confirmation message.
                                                                            repo.RetryAndSync(True)
                                                                            XtraMessageBox.Show(Me, "أضيفت مزامنة الكتالوج إلى قائمة الانتظار.", "المتجر")
                                                                        End Sub)
        AddHandler importItem.ItemClick, Sub() SilaStoreDesktop.TryAction(Sub()
                                                                              Using dialog = New OpenFileDialog With {.Filter = "CSV|*.csv"}
                                                                                  ' Cancelling the dialog returns early, so nothing is
                                                                                  ' imported and no message is shown.
                                                                                  If dialog.ShowDialog(FindForm()) <> DialogResult.OK Then Return
                                                                                  repo.ImportPublication(dialog.FileName)
                                                                                  XtraMessageBox.Show(Me, "تم استيراد إعدادات النشر.", "المتجر")
                                                                              End Using
                                                                          End Sub)
        AddHandler upgradeItem.ItemClick, Sub() SilaStoreDesktop.TryAction(Sub()
                                                                               ' Build follows Install because the result can
                                                                               ' change Ready, which decides every command's
                                                                               ' visibility.
                                                                               repo.Install()
                                                                               XtraMessageBox.Show(Me, "مخطط التكامل محدث.", "المتجر")
                                                                               Build()
                                                                           End Sub)
        AddHandler helpItem.ItemClick, Sub() SilaStoreDesktop.TryAction(Sub() SilaStoreDesktop.QuickStart(FindForm()))
        ' The integer tells Tidy which of the three connection boxes was just left: 0 endpoint, 1
        ' key, 2 secret.
        AddHandler endpoint.Leave, Sub() TidyConnection(0)
        AddHandler key.Leave, Sub() TidyConnection(1)
        AddHandler secret.Leave, Sub() TidyConnection(2)
    End Sub

    ''' <summary>
    ''' Copies the three texts into locals and hands them to Tidy, then writes back only the boxes
    ''' whose value changed. Allow-local is only ever switched on here, never off.
    ''' </summary>
    Private Sub TidyConnection(field As Integer)
        Dim endpoint = Me.endpoint.Text, keyId = key.Text, secret = Me.secret.Text
        VelratoStoreConnectionBlock.Tidy(field, endpoint, keyId, secret)
        If endpoint <> Me.endpoint.Text Then Me.endpoint.Text = endpoint
        If keyId <> key.Text Then key.Text = keyId
        If secret <> Me.secret.Text Then Me.secret.Text = secret
        If VelratoStoreConnectionBlock.NeedsLocalHttp(endpoint) AndAlso Not allowLocal.IsOn Then allowLocal.IsOn = True
    End Sub

    Private Sub Build()
        Dim ready As Boolean
        Using connection = repo.Open()
            ready = VelratoStoreRepository.Ready(connection)
        End Using
        ' Manage rights need both a ready store and ChStoreSettings. The setup button also shows
        ' when the store is not ready, so any user can start setup in that case.
        Dim manage As Boolean = ready AndAlso repo.Can("ChStoreSettings")
        setupButton.Visible = Not ready OrElse manage
        saveButton.Visible = manage
        healthButton.Visible = manage
        ordersButton.Visible = ready AndAlso repo.Can("ChStoreOrders")
        ' Bulk needs both publish and price rights. Example: a ready user with ChStoreOrders only
        ' sees Orders, while Save, Health and the whole body stay hidden or disabled.
        bulkButton.Visible = ready AndAlso repo.Can("ChStorePublish") AndAlso repo.Can("ChStorePrices")
        policiesItem.Visibility = If(ready AndAlso repo.Can("ChStorePrices"), BarItemVisibility.Always, BarItemVisibility.Never)
        For Each item In {sqlAccountItem, retryItem, syncItem, importItem, upgradeItem, logItem}
            item.Visibility = If(manage, BarItemVisibility.Always, BarItemVisibility.Never)
        Next
        body.Enabled = manage
        ' Both early returns skip loading, so the loaded* fields and the editors keep whatever
        ' values they held before.
        If Not ready Then
            statusLine.Text = "لم يُهيأ المتجر لهذه الشركة بعد. اضغط «تهيئة المتجر»: ثلاث خطوات تجهز الدفاتر والربط والأصناف."
            Return
        End If
        If Not manage Then
            statusLine.Text = "المتجر الإلكتروني: الأوامر المتاحة حسب صلاحياتك."
            Return
        End If
        Dim settings = repo.Settings()
        loadedEnabled = settings("Enabled") : loadedBootstrap = settings("BootstrapConfirmed") : loadedEndpoint = settings("Endpoint")
        loadedKey = settings("ConnectorID") : loadedAllowLocal = VelratoStoreRepository.AllowLocalHttp(settings)
        integrationEnabled.IsOn = loadedEnabled : bootstrap.IsOn = loadedBootstrap : endpoint.Text = loadedEndpoint
        ' The key box is left blank when no endpoint is saved, even though a ConnectorID value was
        ' read.
        key.Text = If(loadedEndpoint = "", "", loadedKey.ToString()) : allowLocal.IsOn = loadedAllowLocal
        ' The lookups are cleared and refilled on every Build. The last argument is the image
        ' index used for each item.
        BindLookup(store, "SELECT StoreID ID,StoreName Name FROM dbo.TblStore", 4)
        BindLookup(preliminary, "SELECT SheetID ID,SheetName Name FROM dbo.TblSheet WHERE DocumentType=5 AND ISNULL(Del,0)=0", 5)
        BindLookup(sales, "SELECT SheetID ID,SheetName Name FROM dbo.TblSheet WHERE DocumentType=1 AND ISNULL(Del,0)=0", 5)
        account.Bind(repo, VelratoStoreRepository.Column(Of Long)(settings, "GuestAccountID", 0))
        ' DBNull is mapped to Nothing so the editor shows no selection rather than failing on
        ' conversion.
        store.EditValue = If(IsDBNull(settings("StoreID")), Nothing, settings("StoreID"))
        preliminary.EditValue = If(IsDBNull(settings("PreliminarySheetID")), Nothing, settings("PreliminarySheetID"))
        sales.EditValue = If(IsDBNull(settings("SalesSheetID")), Nothing, settings("SalesSheetID"))
        shipping.Bind(repo, VelratoStoreRepository.Column(Of Long)(settings, "ShippingItemID", 0))
        ' The stored GuestPrice and MemberPrice values are used directly as list indexes.
        guest.SelectedIndex = settings("GuestPrice") : member.SelectedIndex = settings("MemberPrice")
        setupButton.Text = If(SilaStoreDiagnostics.IsSetupComplete(repo), "إعادة التهيئة", "تهيئة المتجر")
        statusLine.Text = SilaStoreDiagnostics.Summary(repo)
    End Sub

    Private Sub SaveSettings()
        ' All three fields are tidied first, so validation and saving see normalized text even if
        ' a box never lost focus.
        TidyConnection(0) : TidyConnection(1) : TidyConnection(2)
        Dim typedKey = key.Text.Trim(), keyId As Guid
        ' A blank key is allowed and leaves keyId as Guid.Empty, which the later steps treat as
        ' "no new key".
        If typedKey <> "" AndAlso Not Guid.TryParse(typedKey, keyId) Then Throw New InvalidOperationException("معرف الموصل غير صالح.")
        ' A non-blank secret must still be at least 32 characters after trimming, so a secret made
        ' only of spaces is rejected.
        If secret.Text <> "" AndAlso (String.IsNullOrWhiteSpace(secret.Text) OrElse secret.Text.Trim().Length < 32) Then Throw New InvalidOperationException("مفتاح التوقيع غير صالح")
        ' Books are saved unconditionally and before the connection steps, so they stay saved even
        ' if a later step throws.
        repo.SaveBooks(SilaStoreDesktop.Selected(store), SilaStoreDesktop.Selected(preliminary), SilaStoreDesktop.Selected(sales),
                       account.SelectedID, guest.SelectedIndex, member.SelectedIndex, shipping.SelectedID)
        Dim endpoint = VelratoStoreProtocol.NormalizeEndpoint(Me.endpoint.Text)
        ' Example: with the endpoint unchanged, the key blank and allow-local untouched,
        ' SaveConnection is skipped entirely.
        If endpoint <> loadedEndpoint OrElse (keyId <> Nothing AndAlso keyId <> loadedKey) OrElse allowLocal.IsOn <> loadedAllowLocal Then repo.SaveConnection(endpoint, keyId, allowLocal.IsOn)
        If secret.Text <> "" Then
            ' Opens a connection only to check ChStoreSettings before the secret is written to
            ' this machine.
            Using connection = repo.Open() : repo.Demand(connection, Nothing, "ChStoreSettings") : End Using
            ' If no key was typed, the secret is stored under the key that was last loaded.
            SilaStoreSecrets.Save(repo.ConnectionString, If(keyId = Nothing, loadedKey, keyId), secret.Text.Trim())
            repo.Log("info", "settings", "secret_saved", "حُفظ مفتاح التوقيع على هذا الجهاز", Nothing)
        End If
        If bootstrap.IsOn <> loadedBootstrap Then repo.SetBootstrap(bootstrap.IsOn, 0)
        If integrationEnabled.IsOn <> loadedEnabled Then repo.SetEnabled(integrationEnabled.IsOn)
        ' The secret box is cleared after saving, so a blank secret on the next save keeps the
        ' stored one.
        secret.Text = ""
        XtraMessageBox.Show(Me, "تم حفظ إعدادات المتجر.", "المتجر")
        Build()
    End Sub

    ''' <summary>
    ''' The query must return ID and Name columns. ID is converted with CLng and becomes each item's
    ''' value, and Name becomes its caption.
    ''' </summary>
    Private Sub BindLookup(editor As SilaStoreChoice, sql As String, icon As Integer)
        editor.Properties.Items.Clear()
        For Each row As DataRow In repo.Read(sql).Rows
            editor.Properties.Items.Add(New ImageComboBoxItem(CStr(row("Name")), CLng(row("ID")), icon))
        Next
    End Sub
End Class
