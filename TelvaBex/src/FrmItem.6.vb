' Prepares the item form when it loads. It first checks the user's licence with
' GlobalVariables.FormAccess and closes the form if access is denied. It then sets up the grid's
' wrapping editors and buffered name search, and creates an HttpClient only when a
' HomeAssistantURL setting is present. Next it resets the entry fields through BtnNew_Click and
' shows or hides cost, price, module, expiry and serial-number parts from the user row (UserDr)
' and program settings (ProgDr). Because later steps can override earlier ones, their order
' matters, and the form opens any preselected item and attaches AddDirtyEvent only at the end.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports System.Net.Http
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid.Columns

Partial Public Class FrmItem
    Inherits DevExpress.XtraEditors.XtraForm

    Private Sub FrmFile_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' EnsureItemPickerEditors runs before the licence check, so the picker editors are
        ' prepared even when the form then closes.
        EnsureItemPickerEditors()
        ' The form's Tag is the permission key. On denial the message is shown and Close is
        ' called, and Return stops the rest of the setup from running.
        If Not GlobalVariables.FormAccess(CStr(Tag), False) Then
            XtraMessageBox.Show("عذراً... ترخيصك لايدعـم هذه الخدمـة, حاول ثانية أو اتصل بمسؤول النظام", "تنبيــه", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Close()
            Return
        End If
        ' Lets grid rows grow in height to fit the wrapped, multi-line text set up in the loop
        ' below.
        GridView1.OptionsView.RowAutoHeight = True
        Dim homeAssistantUrl As Object
        Dim expiryEnabled As Boolean
        ' Every column except the image column gets word wrap and its own new
        ' RepositoryItemMemoEdit, so long text shows on several lines. The image column keeps its
        ' existing editor.
        For Each column As GridColumn In GridView1.Columns
            If column.Name <> colItemImage.Name Then
                Dim gridColumn As GridColumn = GridView1.Columns.ColumnByName(column.Name)
                gridColumn.AppearanceCell.TextOptions.WordWrap = WordWrap.Wrap
                Dim memoEdit As New RepositoryItemMemoEdit()
                gridColumn.ColumnEdit = memoEdit
            End If
        Next
        ' ForceInitialize makes the grid finish initialising now, so the column editors above are
        ' in place before any data is bound.
        GridControl1.ForceInitialize()
        ' With Buffered mode and a 300 ms delay, EditValueChanged fires only once typing pauses
        ' for 300 ms. For example, five letters typed quickly raise one event instead of five.
        ItemName.Properties.EditValueChangedFiringMode = EditValueChangedFiringMode.Buffered
        ItemName.Properties.EditValueChangedDelay = 300
        homeAssistantUrl = TelvaBexModule.ProgDr("HomeAssistantURL")
        ' The setting counts as absent when it is Nothing, blank after trimming, or "0". In those
        ' cases no client is created and GroupSmartDevice keeps its designer visibility.
        If Not (IsNothing(homeAssistantUrl) OrElse homeAssistantUrl.ToString().Trim() = "" OrElse homeAssistantUrl = "0") Then
            ' A new HttpClient is created on each load, with an Authorization header of the form
            ' "Bearer " followed by TOKEN.
            client = New HttpClient()
            client.DefaultRequestHeaders.Add("Authorization", String.Format("Bearer {0}", TOKEN))
            GroupSmartDevice.Visible = True
        End If
        UcItemMasterManagement1.ConnectionString = ItemMasterConnectionString
        ' The current user is converted with OBJ.ToDec and then CLng to give the numeric save
        ' user.
        UcItemMasterManagement1.SaveUser = CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.User, Nothing))
        ' Resets the form to a new, empty entry. TempItemName is written after this reset, so the
        ' reset cannot overwrite it.
        BtnNew_Click(Nothing, Nothing)
        If TempItemName <> "" Then
            ItemName.Text = TempItemName
        End If
        ' When a user row exists and BarMojmalDakhl is 0, the two cost columns are hidden and
        ' removed from the column chooser, along with their labels and editors. With no user row,
        ' the Else branch runs. That branch makes the columns showable again but does not set them
        ' visible.
        If Not IsNothing(TelvaBexModule.UserDr) AndAlso TelvaBexModule.UserDr("BarMojmalDakhl") = 0 Then
            GridView1.Columns.ColumnByName(colItemCost.Name).Visible = False
            GridView1.Columns.ColumnByName(colItemCost.Name).OptionsColumn.AllowShowHide = False
            GridView1.Columns.ColumnByName(colItemLastSarShra.Name).Visible = False
            GridView1.Columns.ColumnByName(colItemLastSarShra.Name).OptionsColumn.AllowShowHide = False
            LabelItemCost.Visible = False
            ItemCost.Visible = False
            LabelItemLastSarShra.Visible = False
            ItemLastSarShra.Visible = False
        Else
            GridView1.Columns.ColumnByName(colItemCost.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemLastSarShra.Name).OptionsColumn.AllowShowHide = True
            LabelItemCost.Visible = True
            ItemCost.Visible = True
            LabelItemLastSarShra.Visible = True
            ItemLastSarShra.Visible = True
        End If
        ' Follows the same pattern for the three ItemSar price columns, controlled by the
        ' ShowSarPay flag. A missing user row again leaves the fields shown.
        If Not IsNothing(TelvaBexModule.UserDr) AndAlso TelvaBexModule.UserDr("ShowSarPay") = 0 Then
            GridView1.Columns.ColumnByName(colItemSar.Name).Visible = False
            GridView1.Columns.ColumnByName(colItemSar.Name).OptionsColumn.AllowShowHide = False
            GridView1.Columns.ColumnByName(colItemSarJ.Name).Visible = False
            GridView1.Columns.ColumnByName(colItemSarJ.Name).OptionsColumn.AllowShowHide = False
            GridView1.Columns.ColumnByName(colItemSarJJ.Name).Visible = False
            GridView1.Columns.ColumnByName(colItemSarJJ.Name).OptionsColumn.AllowShowHide = False
            LabelItemSar.Visible = False
            LabelItemSarJ.Visible = False
            LabelItemSarJJ.Visible = False
            ItemSar.Visible = False
            ItemSarJ.Visible = False
            ItemSarJJ.Visible = False
        Else
            GridView1.Columns.ColumnByName(colItemSar.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemSarJ.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemSarJJ.Name).OptionsColumn.AllowShowHide = True
            LabelItemSar.Visible = True
            LabelItemSarJ.Visible = True
            LabelItemSarJJ.Visible = True
            ItemSar.Visible = True
            ItemSarJ.Visible = True
            ItemSarJJ.Visible = True
        End If
        ' Only a TreeJardType of 0 hides the store tree column in GridView5; any other value
        ' leaves it as designed.
        If TelvaBexModule.ProgDr("TreeJardType") = 0 Then
            GridView5.Columns.ColumnByName(colStoreTreeName.Name).Visible = False
        End If
        ' Each enabled module selects its own tab. If several are on, the last one checked wins:
        ' Restaurant, then Car, then Gartefen. Module columns are only made showable and are not
        ' switched visible.
        If TelvaBexModule.ProgDr("SystemEdit_Gartefen") = 1 Then
            XtraTabPageMoreInfo_Gartefen.PageVisible = True
            XtraTabControl1.SelectedTabPage = XtraTabPageMoreInfo_Gartefen
            GridView1.Columns.ColumnByName(colItemAlraqmAltejary.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemCarName.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemCarModel.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemGlassType.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemGlassColor.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemAlmaqas.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemStoreName.Name).OptionsColumn.AllowShowHide = True
        End If
        If TelvaBexModule.ProgDr("SystemEdit_Car") = 1 Then
            XtraTabPageMoreInfo_Car.PageVisible = True
            XtraTabControl1.SelectedTabPage = XtraTabPageMoreInfo_Car
            GridView1.Columns.ColumnByName(colCarIDNo.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarColor.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarCountry.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarMeter.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarYearMade.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarMoreInfo.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarStoreInfo.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarHajezInfo.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarSaleInfo.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colCarEngine.Name).OptionsColumn.AllowShowHide = True
        End If
        ' PelteZa has no tab of its own, so it only makes its columns available in the chooser and
        ' does not change the selected tab.
        If TelvaBexModule.ProgDr("SystemEdit_PelteZa") = 1 Then
            GridView1.Columns.ColumnByName(colItemTreeName.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKham2.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKham1.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKham3.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKham2Wazn.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKham1Wazn.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKham3Wazn.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemTadlee.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemSenf.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemAltol.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemAlard.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemAlertefa.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemSharehaAltol.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemSharehaAlard.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemForma.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemAdadInForma.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemMasaha.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colMontajNote.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemClolorCount.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemKlasheh.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colMontajColor1.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colMontajColor2.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colMontajColor3.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colMontajColor4.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colMontajColor5.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemTaglef.Name).OptionsColumn.AllowShowHide = True
            GridView1.Columns.ColumnByName(colItemTransfer.Name).OptionsColumn.AllowShowHide = True
        End If
        If TelvaBexModule.ProgDr("SystemEdit_Resturant") = 1 Then
            XtraTabPageMoreInfo_Resturant.PageVisible = True
            XtraTabControl1.SelectedTabPage = XtraTabPageMoreInfo_Resturant
        End If
        ' The gift tab is only ever shown here and is never hidden, so it otherwise keeps its
        ' designer state.
        If TelvaBexModule.ProgDr("AllowGift") = 1 Then
            XtraTabPageGift.PageVisible = True
        End If
        ' These steps run unconditionally: the Cysarex group is hidden, the barcode group is
        ' shrunk to 35 pixels, and five GridView3 columns are hidden whatever the settings.
        GroupControlCysarex.Visible = False
        GroupControlBarcode.Height = 35
        GridView3.Columns.ColumnByName(colAlhozma.Name).Visible = False
        GridView3.Columns.ColumnByName(colAltol.Name).Visible = False
        GridView3.Columns.ColumnByName(colAlard.Name).Visible = False
        GridView3.Columns.ColumnByName(colAlertefa.Name).Visible = False
        GridView3.Columns.ColumnByName(colBarcodeSaleStatus.Name).Visible = False
        ' A pending _newClickExpirySetting overrides SilaExpiryDateSettings.IsEnabled() for this
        ' one load, then is cleared so the next load reads the setting again. For example, a held
        ' value of False hides the expiry checkbox even when the setting is on.
        expiryEnabled = If(_newClickExpirySetting.HasValue, _newClickExpirySetting.Value, SilaExpiryDateSettings.IsEnabled())
        _newClickExpirySetting = Nothing
        ItemHasSlahia.Visible = expiryEnabled
        ' When expiry dates are enabled, nothing is switched on here, so the refresh button, the
        ' expiry tab and the checkbox keep their designer state.
        If Not expiryEnabled Then
            BtnRefreshSlahiaMelsavel.Visible = False
            XtraTabPageSlahiaDate.PageVisible = False
            ItemHasSlahia.Enabled = False
        End If
        ' Serial numbers use a separate permission key. Access only enables the checkbox and tab;
        ' without it they keep their designer state.
        If GlobalVariables.FormAccess("الأرقام التسلسلية", False) Then
            ItemHasSerialNumber.Enabled = True
            XtraTabPageSerialNumber.PageVisible = True
        End If
        ' Because this runs after the BarMojmalDakhl branch, a SystemType of 4 hides the cost
        ' fields even when that branch showed them. It also hides the whole tab control.
        If TelvaBexModule.OBJ.ToDec(TelvaBexModule.ProgDr("SystemType"), Nothing) = 4 Then
            XtraTabControl1.Visible = False
            LabelControl11.Visible = False
            ItemMelsavel.Visible = False
            LabelItemCost.Visible = False
            ItemCost.Visible = False
            LabelItemLastSarShra.Visible = False
            ItemLastSarShra.Visible = False
        End If
        ' A nonzero SelectedItemID is placed in ItemID, and ItemID_KeyDown is called with Nothing
        ' arguments to load that item. The ID is then reset to 0 so a later load does not reopen
        ' it.
        If SelectedItemID <> 0 Then
            ItemID.Text = CStr(SelectedItemID)
            ItemID_KeyDown(Nothing, Nothing)
            SelectedItemID = 0
        End If
        ' Runs last, after every value this setup writes into the editors, including TempItemName
        ' and any item loaded just above.
        AddDirtyEvent(Me)
    End Sub

    Private Sub FrmFatora_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    End Sub

End Class
