Partial Class FrmMakhzonHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart4()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMakhzonHaraka))
        Me.colItemAlard.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAlard.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemAlard.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAlard.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAlard.Caption = "العرض"
        Me.colItemAlard.FieldName = "ItemAlard"
        Me.colItemAlard.Name = "colItemAlard"
        Me.colItemAlard.OptionsColumn.AllowFocus = False
        Me.colItemAlard.OptionsColumn.AllowShowHide = False
        Me.colItemAlard.OptionsColumn.ReadOnly = True
        Me.colItemAlertefa.AppearanceCell.Options.UseTextOptions = True
        Me.colItemAlertefa.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAlertefa.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAlertefa.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemAlertefa.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAlertefa.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAlertefa.Caption = "الإرتفاع"
        Me.colItemAlertefa.FieldName = "ItemAlertefa"
        Me.colItemAlertefa.Name = "colItemAlertefa"
        Me.colItemAlertefa.OptionsColumn.AllowFocus = False
        Me.colItemAlertefa.OptionsColumn.AllowShowHide = False
        Me.colItemAlertefa.OptionsColumn.ReadOnly = True
        Me.colItemSharehaAltol.AppearanceCell.Options.UseTextOptions = True
        Me.colItemSharehaAltol.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSharehaAltol.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSharehaAltol.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemSharehaAltol.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSharehaAltol.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSharehaAltol.Caption = "طول الشريحة"
        Me.colItemSharehaAltol.FieldName = "ItemSharehaAltol"
        Me.colItemSharehaAltol.Name = "colItemSharehaAltol"
        Me.colItemSharehaAltol.OptionsColumn.AllowFocus = False
        Me.colItemSharehaAltol.OptionsColumn.AllowShowHide = False
        Me.colItemSharehaAltol.OptionsColumn.ReadOnly = True
        Me.colItemSharehaAlard.AppearanceCell.Options.UseTextOptions = True
        Me.colItemSharehaAlard.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSharehaAlard.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSharehaAlard.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemSharehaAlard.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSharehaAlard.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSharehaAlard.Caption = "عرض الشريحة"
        Me.colItemSharehaAlard.FieldName = "ItemSharehaAlard"
        Me.colItemSharehaAlard.Name = "colItemSharehaAlard"
        Me.colItemSharehaAlard.OptionsColumn.AllowFocus = False
        Me.colItemSharehaAlard.OptionsColumn.AllowShowHide = False
        Me.colItemSharehaAlard.OptionsColumn.ReadOnly = True
        Me.colItemMasaha.AppearanceCell.Options.UseTextOptions = True
        Me.colItemMasaha.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemMasaha.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemMasaha.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemMasaha.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemMasaha.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemMasaha.Caption = "المساحة"
        Me.colItemMasaha.FieldName = "ItemMasaha"
        Me.colItemMasaha.Name = "colItemMasaha"
        Me.colItemMasaha.OptionsColumn.AllowFocus = False
        Me.colItemMasaha.OptionsColumn.AllowShowHide = False
        Me.colItemMasaha.OptionsColumn.ReadOnly = True
        Me.colItemForma.AppearanceCell.Options.UseTextOptions = True
        Me.colItemForma.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemForma.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemForma.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemForma.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemForma.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemForma.Caption = "الفورمة"
        Me.colItemForma.FieldName = "ItemForma"
        Me.colItemForma.Name = "colItemForma"
        Me.colItemForma.OptionsColumn.AllowFocus = False
        Me.colItemForma.OptionsColumn.AllowShowHide = False
        Me.colItemForma.OptionsColumn.ReadOnly = True
        Me.colItemAdadInForma.AppearanceCell.Options.UseTextOptions = True
        Me.colItemAdadInForma.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAdadInForma.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAdadInForma.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemAdadInForma.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAdadInForma.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAdadInForma.Caption = "العدد في الفورمة"
        Me.colItemAdadInForma.FieldName = "ItemAdadInForma"
        Me.colItemAdadInForma.Name = "colItemAdadInForma"
        Me.colItemAdadInForma.OptionsColumn.AllowFocus = False
        Me.colItemAdadInForma.OptionsColumn.AllowShowHide = False
        Me.colItemAdadInForma.OptionsColumn.ReadOnly = True
        Me.colItemClolorCount.AppearanceCell.Options.UseTextOptions = True
        Me.colItemClolorCount.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemClolorCount.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemClolorCount.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemClolorCount.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemClolorCount.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemClolorCount.Caption = "عدد ألوان الطباعة"
        Me.colItemClolorCount.FieldName = "ItemClolorCount"
        Me.colItemClolorCount.Name = "colItemClolorCount"
        Me.colItemClolorCount.OptionsColumn.AllowFocus = False
        Me.colItemClolorCount.OptionsColumn.AllowShowHide = False
        Me.colItemClolorCount.OptionsColumn.ReadOnly = True
        Me.colItemKlasheh.AppearanceCell.Options.UseTextOptions = True
        Me.colItemKlasheh.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKlasheh.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKlasheh.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemKlasheh.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKlasheh.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKlasheh.Caption = "الكلاشية"
        Me.colItemKlasheh.FieldName = "ItemKlasheh"
        Me.colItemKlasheh.Name = "colItemKlasheh"
        Me.colItemKlasheh.OptionsColumn.AllowFocus = False
        Me.colItemKlasheh.OptionsColumn.AllowShowHide = False
        Me.colItemKlasheh.OptionsColumn.ReadOnly = True
        Me.colMontajColor1.AppearanceCell.Options.UseTextOptions = True
        Me.colMontajColor1.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajColor1.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajColor1.AppearanceHeader.Options.UseTextOptions = True
        Me.colMontajColor1.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajColor1.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajColor1.Caption = "اللون-1"
        Me.colMontajColor1.FieldName = "MontajColor1"
        Me.colMontajColor1.Name = "colMontajColor1"
        Me.colMontajColor1.OptionsColumn.AllowFocus = False
        Me.colMontajColor1.OptionsColumn.AllowShowHide = False
        Me.colMontajColor1.OptionsColumn.ReadOnly = True
        Me.colMontajColor2.AppearanceCell.Options.UseTextOptions = True
        Me.colMontajColor2.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajColor2.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajColor2.AppearanceHeader.Options.UseTextOptions = True
        Me.colMontajColor2.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajColor2.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajColor2.Caption = "اللون-2"
        Me.colMontajColor2.FieldName = "MontajColor2"
        Me.colMontajColor2.Name = "colMontajColor2"
        Me.colMontajColor2.OptionsColumn.AllowFocus = False
        Me.colMontajColor2.OptionsColumn.AllowShowHide = False
        Me.colMontajColor2.OptionsColumn.ReadOnly = True
        Me.colMontajColor3.AppearanceCell.Options.UseTextOptions = True
        Me.colMontajColor3.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajColor3.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajColor3.AppearanceHeader.Options.UseTextOptions = True
        Me.colMontajColor3.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajColor3.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajColor3.Caption = "اللون-3"
        Me.colMontajColor3.FieldName = "MontajColor3"
        Me.colMontajColor3.Name = "colMontajColor3"
        Me.colMontajColor3.OptionsColumn.AllowFocus = False
        Me.colMontajColor3.OptionsColumn.AllowShowHide = False
        Me.colMontajColor3.OptionsColumn.ReadOnly = True
        Me.colMontajColor4.AppearanceCell.Options.UseTextOptions = True
        Me.colMontajColor4.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajColor4.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajColor4.AppearanceHeader.Options.UseTextOptions = True
        Me.colMontajColor4.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajColor4.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajColor4.Caption = "اللون-4"
        Me.colMontajColor4.FieldName = "MontajColor4"
        Me.colMontajColor4.Name = "colMontajColor4"
        Me.colMontajColor4.OptionsColumn.AllowFocus = False
        Me.colMontajColor4.OptionsColumn.AllowShowHide = False
        Me.colMontajColor4.OptionsColumn.ReadOnly = True
        Me.colMontajColor5.AppearanceCell.Options.UseTextOptions = True
        Me.colMontajColor5.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajColor5.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajColor5.AppearanceHeader.Options.UseTextOptions = True
        Me.colMontajColor5.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajColor5.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajColor5.Caption = "اللون-5"
        Me.colMontajColor5.FieldName = "MontajColor5"
        Me.colMontajColor5.Name = "colMontajColor5"
        Me.colMontajColor5.OptionsColumn.AllowFocus = False
        Me.colMontajColor5.OptionsColumn.AllowShowHide = False
        Me.colMontajColor5.OptionsColumn.ReadOnly = True
        Me.colItemTaglef.AppearanceCell.Options.UseTextOptions = True
        Me.colItemTaglef.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemTaglef.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemTaglef.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemTaglef.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemTaglef.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemTaglef.Caption = "بيانات التغليف"
        Me.colItemTaglef.FieldName = "ItemTaglef"
        Me.colItemTaglef.Name = "colItemTaglef"
        Me.colItemTaglef.OptionsColumn.AllowFocus = False
        Me.colItemTaglef.OptionsColumn.AllowShowHide = False
        Me.colItemTaglef.OptionsColumn.ReadOnly = True
        Me.colItemTransfer.AppearanceCell.Options.UseTextOptions = True
        Me.colItemTransfer.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemTransfer.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemTransfer.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemTransfer.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemTransfer.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemTransfer.Caption = "بيانات النقل"
        Me.colItemTransfer.FieldName = "ItemTransfer"
        Me.colItemTransfer.Name = "colItemTransfer"
        Me.colItemTransfer.OptionsColumn.AllowFocus = False
        Me.colItemTransfer.OptionsColumn.AllowShowHide = False
        Me.colItemTransfer.OptionsColumn.ReadOnly = True
        Me.colMontajNote.AppearanceCell.Options.UseTextOptions = True
        Me.colMontajNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colMontajNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMontajNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMontajNote.Caption = "ملاحظات"
        Me.colMontajNote.FieldName = "MontajNote"
        Me.colMontajNote.Name = "colMontajNote"
        Me.colMontajNote.OptionsColumn.AllowFocus = False
        Me.colMontajNote.OptionsColumn.AllowShowHide = False
        Me.colMontajNote.OptionsColumn.ReadOnly = True
        Me.colTotalMasaha.AppearanceCell.Options.UseTextOptions = True
        Me.colTotalMasaha.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTotalMasaha.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTotalMasaha.AppearanceHeader.Options.UseTextOptions = True
        Me.colTotalMasaha.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTotalMasaha.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTotalMasaha.Caption = "إجمالي المساحة"
        Me.colTotalMasaha.FieldName = "TotalMasaha"
        Me.colTotalMasaha.Name = "colTotalMasaha"
        Me.colTotalMasaha.OptionsColumn.AllowFocus = False
        Me.colTotalMasaha.OptionsColumn.AllowShowHide = False
        Me.colTotalMasaha.OptionsColumn.ReadOnly = True
        Me.colMetrSar.AppearanceCell.Options.UseTextOptions = True
        Me.colMetrSar.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMetrSar.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMetrSar.AppearanceHeader.Options.UseTextOptions = True
        Me.colMetrSar.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMetrSar.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMetrSar.Caption = "سعر المتر"
        Me.colMetrSar.FieldName = "MetrSar"
        Me.colMetrSar.Name = "colMetrSar"
        Me.colMetrSar.OptionsColumn.AllowFocus = False
        Me.colMetrSar.OptionsColumn.AllowShowHide = False
        Me.colMetrSar.OptionsColumn.ReadOnly = True
        Me.colTotalItemKham1Wazn.AppearanceCell.Options.UseTextOptions = True
        Me.colTotalItemKham1Wazn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTotalItemKham1Wazn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTotalItemKham1Wazn.AppearanceHeader.Options.UseTextOptions = True
        Me.colTotalItemKham1Wazn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTotalItemKham1Wazn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTotalItemKham1Wazn.Caption = "إجمالي وزن الطبقة الخارجية"
        Me.colTotalItemKham1Wazn.FieldName = "TotalItemKham1Wazn"
        Me.colTotalItemKham1Wazn.Name = "colTotalItemKham1Wazn"
        Me.colTotalItemKham1Wazn.OptionsColumn.AllowFocus = False
        Me.colTotalItemKham1Wazn.OptionsColumn.AllowShowHide = False
        Me.colTotalItemKham1Wazn.OptionsColumn.ReadOnly = True
        Me.colTotalItemKham1Wazn.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "TotalItemKham1Wazn", "{0:0.###}")})
        Me.colTotalItemKham2Wazn.AppearanceCell.Options.UseTextOptions = True
        Me.colTotalItemKham2Wazn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTotalItemKham2Wazn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTotalItemKham2Wazn.AppearanceHeader.Options.UseTextOptions = True
        Me.colTotalItemKham2Wazn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTotalItemKham2Wazn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTotalItemKham2Wazn.Caption = "إجمالي وزن الطبقة الداخلية"
        Me.colTotalItemKham2Wazn.FieldName = "TotalItemKham2Wazn"
        Me.colTotalItemKham2Wazn.Name = "colTotalItemKham2Wazn"
        Me.colTotalItemKham2Wazn.OptionsColumn.AllowFocus = False
        Me.colTotalItemKham2Wazn.OptionsColumn.AllowShowHide = False
        Me.colTotalItemKham2Wazn.OptionsColumn.ReadOnly = True
        Me.colTotalItemKham2Wazn.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "TotalItemKham2Wazn", "{0:0.###}")})
        Me.colTotalItemKham3Wazn.AppearanceCell.Options.UseTextOptions = True
        Me.colTotalItemKham3Wazn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTotalItemKham3Wazn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTotalItemKham3Wazn.AppearanceHeader.Options.UseTextOptions = True
        Me.colTotalItemKham3Wazn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTotalItemKham3Wazn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTotalItemKham3Wazn.Caption = "إجمالي وزن الزقزاق"
        Me.colTotalItemKham3Wazn.FieldName = "TotalItemKham3Wazn"
        Me.colTotalItemKham3Wazn.Name = "colTotalItemKham3Wazn"
        Me.colTotalItemKham3Wazn.OptionsColumn.AllowFocus = False
        Me.colTotalItemKham3Wazn.OptionsColumn.AllowShowHide = False
        Me.colTotalItemKham3Wazn.OptionsColumn.ReadOnly = True
        Me.colTotalItemKham3Wazn.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "TotalItemKham3Wazn", "{0:0.###}")})
        Me.colTotalItemKhamWazn.AppearanceCell.Options.UseTextOptions = True
        Me.colTotalItemKhamWazn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTotalItemKhamWazn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTotalItemKhamWazn.AppearanceHeader.Options.UseTextOptions = True
        Me.colTotalItemKhamWazn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTotalItemKhamWazn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTotalItemKhamWazn.Caption = "كمية الأطنان"
        Me.colTotalItemKhamWazn.FieldName = "TotalItemKhamWazn"
        Me.colTotalItemKhamWazn.Name = "colTotalItemKhamWazn"
        Me.colTotalItemKhamWazn.OptionsColumn.AllowFocus = False
        Me.colTotalItemKhamWazn.OptionsColumn.AllowShowHide = False
        Me.colTotalItemKhamWazn.OptionsColumn.ReadOnly = True
        Me.colTotalItemKhamWazn.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "TotalItemKhamWazn", "{0:0.###}")})
        Me.colKmia.AppearanceCell.Options.UseTextOptions = True
        Me.colKmia.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmia.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmia.AppearanceHeader.Options.UseTextOptions = True
        Me.colKmia.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmia.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmia.Caption = "الكمية المطلوبة"
        Me.colKmia.FieldName = "Kmia"
        Me.colKmia.MinWidth = 90
        Me.colKmia.Name = "colKmia"
        Me.colKmia.OptionsColumn.AllowFocus = False
        Me.colKmia.OptionsColumn.ReadOnly = True
        Me.colKmiaSarf.AppearanceCell.Options.UseTextOptions = True
        Me.colKmiaSarf.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaSarf.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaSarf.AppearanceHeader.Options.UseTextOptions = True
        Me.colKmiaSarf.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaSarf.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaSarf.Caption = "الكمية المصروفة"
        Me.colKmiaSarf.FieldName = "KmiaSarf"
        Me.colKmiaSarf.Name = "colKmiaSarf"
        Me.colKmiaSarf.OptionsColumn.AllowFocus = False
        Me.colKmiaSarf.OptionsColumn.AllowShowHide = False
        Me.colKmiaSarf.OptionsColumn.ReadOnly = True
        Me.colKmiaInStore.AppearanceCell.Options.UseTextOptions = True
        Me.colKmiaInStore.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaInStore.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaInStore.AppearanceHeader.Options.UseTextOptions = True
        Me.colKmiaInStore.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaInStore.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaInStore.Caption = "الكمية بالمخزن"
        Me.colKmiaInStore.FieldName = "KmiaInStore"
        Me.colKmiaInStore.Name = "colKmiaInStore"
        Me.colKmiaInStore.OptionsColumn.AllowFocus = False
        Me.colKmiaInStore.OptionsColumn.AllowShowHide = False
        Me.colKmiaInStore.OptionsColumn.ReadOnly = True
        Me.colKmiaEstelamTaht.AppearanceCell.Options.UseTextOptions = True
        Me.colKmiaEstelamTaht.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaEstelamTaht.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaEstelamTaht.AppearanceHeader.Options.UseTextOptions = True
        Me.colKmiaEstelamTaht.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaEstelamTaht.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaEstelamTaht.Caption = "الكمية تحت التشغيل"
        Me.colKmiaEstelamTaht.FieldName = "KmiaEstelamTaht"
        Me.colKmiaEstelamTaht.Name = "colKmiaEstelamTaht"
        Me.colKmiaEstelamTaht.OptionsColumn.AllowFocus = False
        Me.colKmiaEstelamTaht.OptionsColumn.AllowShowHide = False
        Me.colKmiaEstelamTaht.OptionsColumn.ReadOnly = True
        Me.colKmiaEstelam.AppearanceCell.Options.UseTextOptions = True
        Me.colKmiaEstelam.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaEstelam.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaEstelam.AppearanceHeader.Options.UseTextOptions = True
        Me.colKmiaEstelam.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaEstelam.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaEstelam.Caption = "الكمية المنتجة"
        Me.colKmiaEstelam.FieldName = "KmiaEstelam"
        Me.colKmiaEstelam.MinWidth = 90
        Me.colKmiaEstelam.Name = "colKmiaEstelam"
        Me.colKmiaEstelam.OptionsColumn.AllowFocus = False
        Me.colKmiaEstelam.OptionsColumn.ReadOnly = True
        Me.colKmiaMotabaqya.AppearanceCell.Options.UseTextOptions = True
        Me.colKmiaMotabaqya.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaMotabaqya.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaMotabaqya.AppearanceHeader.Options.UseTextOptions = True
        Me.colKmiaMotabaqya.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaMotabaqya.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaMotabaqya.Caption = "الكمية المتبقية"
        Me.colKmiaMotabaqya.FieldName = "KmiaMotabaqya"
        Me.colKmiaMotabaqya.Name = "colKmiaMotabaqya"
        Me.colKmiaMotabaqya.OptionsColumn.AllowFocus = False
        Me.colKmiaMotabaqya.OptionsColumn.AllowShowHide = False
        Me.colKmiaMotabaqya.OptionsColumn.ReadOnly = True
        Me.colKmiaIsPay.AppearanceCell.Options.UseTextOptions = True
        Me.colKmiaIsPay.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaIsPay.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaIsPay.AppearanceHeader.Options.UseTextOptions = True
        Me.colKmiaIsPay.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaIsPay.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaIsPay.Caption = "الكمية المفوترة"
        Me.colKmiaIsPay.FieldName = "KmiaIsPay"
        Me.colKmiaIsPay.Name = "colKmiaIsPay"
        Me.colKmiaIsPay.OptionsColumn.AllowFocus = False
        Me.colKmiaIsPay.OptionsColumn.AllowShowHide = False
        Me.colKmiaIsPay.OptionsColumn.ReadOnly = True
        Me.colKmiaNotIsPay.AppearanceCell.Options.UseTextOptions = True
        Me.colKmiaNotIsPay.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaNotIsPay.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaNotIsPay.AppearanceHeader.Options.UseTextOptions = True
        Me.colKmiaNotIsPay.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaNotIsPay.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaNotIsPay.Caption = "الكمية الغير مفوترة"
        Me.colKmiaNotIsPay.FieldName = "KmiaNotIsPay"
        Me.colKmiaNotIsPay.Name = "colKmiaNotIsPay"
        Me.colKmiaNotIsPay.OptionsColumn.AllowFocus = False
        Me.colKmiaNotIsPay.OptionsColumn.AllowShowHide = False
        Me.colKmiaNotIsPay.OptionsColumn.ReadOnly = True
        Me.colKmiaEstelamQema.AppearanceCell.Options.UseTextOptions = True
        Me.colKmiaEstelamQema.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaEstelamQema.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaEstelamQema.AppearanceHeader.Options.UseTextOptions = True
        Me.colKmiaEstelamQema.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaEstelamQema.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaEstelamQema.Caption = "القيمة المنتجة"
        Me.colKmiaEstelamQema.FieldName = "KmiaEstelamQema"
        Me.colKmiaEstelamQema.Name = "colKmiaEstelamQema"
        Me.colKmiaEstelamQema.OptionsColumn.AllowFocus = False
        Me.colKmiaEstelamQema.OptionsColumn.AllowShowHide = False
        Me.colKmiaEstelamQema.OptionsColumn.ReadOnly = True
        Me.colItemBayan.AppearanceCell.Options.UseTextOptions = True
        Me.colItemBayan.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemBayan.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemBayan.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemBayan.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemBayan.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemBayan.Caption = "بيان المنتج"
        Me.colItemBayan.FieldName = "ItemBayan"
        Me.colItemBayan.MinWidth = 90
        Me.colItemBayan.Name = "colItemBayan"
        Me.colItemBayan.OptionsColumn.AllowFocus = False
        Me.colItemBayan.OptionsColumn.ReadOnly = True
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnRefreshItemMelsavel)
        Me.PanelControl1.Controls.Add(Me.BtnTalabyatReport)
        Me.PanelControl1.Controls.Add(Me.ItemNotSale)
        Me.PanelControl1.Controls.Add(Me.BtnBottomItemSale)
        Me.PanelControl1.Controls.Add(Me.BtnTopItemSale)
        Me.PanelControl1.Controls.Add(Me.BtnPrintGroupHaraka)
        Me.PanelControl1.Controls.Add(Me.BtnReportMore)
        Me.PanelControl1.Controls.Add(Me.BtnManufacturingDemand)
        Me.PanelControl1.Controls.Add(Me.BtnPrint)
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnSearch)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(0, 495)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(932, 45)
        Me.PanelControl1.TabIndex = 1
        '
        'BtnRefreshItemMelsavel
        '
        Me.BtnRefreshItemMelsavel.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnRefreshItemMelsavel.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnRefreshItemMelsavel.ImageOptions.SvgImage = CType(resources.GetObject("BtnRefreshItemMelsavel.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnRefreshItemMelsavel.Location = New System.Drawing.Point(471, 2)
        Me.BtnRefreshItemMelsavel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.BtnRefreshItemMelsavel.Name = "BtnRefreshItemMelsavel"
        Me.BtnRefreshItemMelsavel.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnRefreshItemMelsavel.Size = New System.Drawing.Size(51, 41)
        Me.BtnRefreshItemMelsavel.TabIndex = 8
        Me.BtnRefreshItemMelsavel.TabStop = False
        Me.BtnRefreshItemMelsavel.ToolTip = "تـحـديـث رصيد الأصناف في الفترة"
        '
        'BtnTalabyatReport
        '
        Me.BtnTalabyatReport.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnTalabyatReport.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnTalabyatReport.ImageOptions.SvgImage = CType(resources.GetObject("BtnTalabyatReport.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnTalabyatReport.Location = New System.Drawing.Point(522, 2)
        Me.BtnTalabyatReport.Name = "BtnTalabyatReport"
        Me.BtnTalabyatReport.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnTalabyatReport.Size = New System.Drawing.Size(51, 41)
        Me.BtnTalabyatReport.TabIndex = 7
        Me.BtnTalabyatReport.TabStop = False
        Me.BtnTalabyatReport.ToolTip = "تقرير الطلبـيــــات"
        Me.BtnTalabyatReport.Visible = False
        '
        'ItemNotSale
        '
        Me.ItemNotSale.Dock = System.Windows.Forms.DockStyle.Right
        Me.ItemNotSale.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.ItemNotSale.ImageOptions.SvgImage = CType(resources.GetObject("ItemNotSale.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.ItemNotSale.Location = New System.Drawing.Point(573, 2)
        Me.ItemNotSale.Name = "ItemNotSale"
        Me.ItemNotSale.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.ItemNotSale.Size = New System.Drawing.Size(51, 41)
        Me.ItemNotSale.TabIndex = 6
        Me.ItemNotSale.TabStop = False
        Me.ItemNotSale.ToolTip = "تقرير حركة الأصنـاف الغير مباعة في الفترة"
        '
        'BtnBottomItemSale
        '
        Me.BtnBottomItemSale.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnBottomItemSale.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnBottomItemSale.ImageOptions.SvgImage = CType(resources.GetObject("BtnBottomItemSale.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnBottomItemSale.Location = New System.Drawing.Point(624, 2)
        Me.BtnBottomItemSale.Name = "BtnBottomItemSale"
        Me.BtnBottomItemSale.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnBottomItemSale.Size = New System.Drawing.Size(51, 41)
        Me.BtnBottomItemSale.TabIndex = 5
        Me.BtnBottomItemSale.TabStop = False
        Me.BtnBottomItemSale.ToolTip = "تقرير حركة الأصنـاف الأقـل مبيعـاً في الفترة"
        '
        'BtnTopItemSale
        '
        Me.BtnTopItemSale.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnTopItemSale.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnTopItemSale.ImageOptions.SvgImage = CType(resources.GetObject("BtnTopItemSale.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnTopItemSale.Location = New System.Drawing.Point(675, 2)
        Me.BtnTopItemSale.Name = "BtnTopItemSale"
        Me.BtnTopItemSale.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnTopItemSale.Size = New System.Drawing.Size(51, 41)
        Me.BtnTopItemSale.TabIndex = 4
        Me.BtnTopItemSale.TabStop = False
        Me.BtnTopItemSale.ToolTip = "تقرير حركة الأصنـاف الأكثـر مبيعـاً في الفترة"
        '
        'BtnPrintGroupHaraka
        '
        Me.BtnPrintGroupHaraka.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrintGroupHaraka.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPrintGroupHaraka.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrintGroupHaraka.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrintGroupHaraka.Location = New System.Drawing.Point(726, 2)
        Me.BtnPrintGroupHaraka.Name = "BtnPrintGroupHaraka"
        Me.BtnPrintGroupHaraka.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrintGroupHaraka.Size = New System.Drawing.Size(51, 41)
        Me.BtnPrintGroupHaraka.TabIndex = 3
        Me.BtnPrintGroupHaraka.TabStop = False
        Me.BtnPrintGroupHaraka.ToolTip = "حركة المخزون المجمعة"
        '
        'BtnPrint
        '
        Me.BtnPrint.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnPrint.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnPrint.ImageOptions.SvgImage = CType(resources.GetObject("BtnPrint.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnPrint.Location = New System.Drawing.Point(777, 2)
        Me.BtnPrint.Name = "BtnPrint"
        Me.BtnPrint.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnPrint.Size = New System.Drawing.Size(96, 41)
        Me.BtnPrint.TabIndex = 2
        Me.BtnPrint.TabStop = False
        Me.BtnPrint.ToolTip = "طباعة (F12)"
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(828, 2)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(126, 41)
        Me.BtnNew.TabIndex = 1
        Me.BtnNew.TabStop = False
        Me.BtnNew.ToolTip = "جديد (F1)"
        '
        'BtnSearch
        '
        Me.BtnSearch.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSearch.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleLeft
        Me.BtnSearch.ImageOptions.SvgImage = CType(resources.GetObject("BtnSearch.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSearch.Location = New System.Drawing.Point(879, 2)
        Me.BtnSearch.Name = "BtnSearch"
        Me.BtnSearch.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSearch.Size = New System.Drawing.Size(90, 41)
        Me.BtnSearch.TabIndex = 0
        Me.BtnSearch.TabStop = False
        Me.BtnSearch.ToolTip = "البـحـث (F11)"
        '
        'SidePanel1
        '
        Me.SidePanel1.BorderThickness = 0
        Me.SidePanel1.Controls.Add(Me.GroupControl2)
        Me.SidePanel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SidePanel1.Location = New System.Drawing.Point(0, 428)
        Me.SidePanel1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.SidePanel1.Name = "SidePanel1"
        Me.SidePanel1.Size = New System.Drawing.Size(932, 102)
        Me.SidePanel1.TabIndex = 24
        '
        'GroupControl2
        '
        Me.GroupControl2.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupControl2.Controls.Add(Me.GroupControl4)
        Me.GroupControl2.Controls.Add(Me.GroupSumQema)
        Me.GroupControl2.Controls.Add(Me.TotalAlfarq)
        Me.GroupControl2.Controls.Add(Me.LabelControl6)
        Me.GroupControl2.Controls.Add(Me.LabelControl10)
        Me.GroupControl2.Controls.Add(Me.TotalKmiaPay)
        Me.GroupControl2.Controls.Add(Me.TotalKmiaShra)
        Me.GroupControl2.Controls.Add(Me.LabelControl12)
        For Each TextBoxes As Control In GroupControl2.Controls
            TextBoxes.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        Next
        Me.GroupControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupControl2.Location = New System.Drawing.Point(0, 0)
        Me.GroupControl2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.ShowCaption = False
        Me.GroupControl2.Size = New System.Drawing.Size(932, 102)
        Me.GroupControl2.TabIndex = 2
        Me.GroupControl2.Text = "الـبـحـث"
        '
        'GroupControl4
        '
        Me.GroupControl4.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.GroupControl4.Controls.Add(Me.TotalAlfarq_CostQema)
        Me.GroupControl4.Controls.Add(Me.LabelControl20)
        Me.GroupControl4.Controls.Add(Me.LabelControl21)
        Me.GroupControl4.Controls.Add(Me.LabelControl22)
        Me.GroupControl4.Controls.Add(Me.TotalKmiaShra_CostQema)
        Me.GroupControl4.Controls.Add(Me.TotalKmiaPay_CostQema)
        Me.GroupControl4.Location = New System.Drawing.Point(0, 67)
        Me.GroupControl4.Name = "GroupControl4"
        Me.GroupControl4.ShowCaption = False
        Me.GroupControl4.Size = New System.Drawing.Size(932, 32)
        Me.GroupControl4.TabIndex = 60
        Me.GroupControl4.Text = "GroupControl4"
        '
        'TotalAlfarq_CostQema
        '
        Me.TotalAlfarq_CostQema.EditValue = ""
        Me.TotalAlfarq_CostQema.Location = New System.Drawing.Point(14, 5)
        Me.TotalAlfarq_CostQema.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TotalAlfarq_CostQema.Name = "TotalAlfarq_CostQema"
        Me.TotalAlfarq_CostQema.Properties.Appearance.Options.UseFont = True
        Me.TotalAlfarq_CostQema.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalAlfarq_CostQema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TotalAlfarq_CostQema.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalAlfarq_CostQema.Properties.DisplayFormat.FormatString = "d"
        Me.TotalAlfarq_CostQema.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalAlfarq_CostQema.Properties.EditFormat.FormatString = "d"
        Me.TotalAlfarq_CostQema.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalAlfarq_CostQema.Properties.ReadOnly = True
        Me.TotalAlfarq_CostQema.Size = New System.Drawing.Size(169, 22)
        Me.TotalAlfarq_CostQema.TabIndex = 64
        Me.TotalAlfarq_CostQema.TabStop = False
        '
        'LabelControl20
        '
        Me.LabelControl20.Appearance.Options.UseFont = True
        Me.LabelControl20.Location = New System.Drawing.Point(188, 10)
        Me.LabelControl20.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl20.Name = "LabelControl20"
        Me.LabelControl20.Size = New System.Drawing.Size(65, 13)
        Me.LabelControl20.TabIndex = 65
        Me.LabelControl20.Text = "تكلفة الـفـرق :"
        '
        'LabelControl21
        '
        Me.LabelControl21.Appearance.Options.UseFont = True
        Me.LabelControl21.Location = New System.Drawing.Point(477, 10)
        Me.LabelControl21.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl21.Name = "LabelControl21"
        Me.LabelControl21.Size = New System.Drawing.Size(102, 13)
        Me.LabelControl21.TabIndex = 61
        Me.LabelControl21.Text = "إجـمالي تكلفة الـصادر:"
        '
        'LabelControl22
        '
        Me.LabelControl22.Appearance.Options.UseFont = True
        Me.LabelControl22.Location = New System.Drawing.Point(794, 10)
        Me.LabelControl22.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.LabelControl22.Name = "LabelControl22"
        Me.LabelControl22.Size = New System.Drawing.Size(99, 13)
        Me.LabelControl22.TabIndex = 63
        Me.LabelControl22.Text = "إجـمالي تكلفة الـوارد :"
        '
        'TotalKmiaShra_CostQema
        '
        Me.TotalKmiaShra_CostQema.EditValue = ""
        Me.TotalKmiaShra_CostQema.Location = New System.Drawing.Point(614, 5)
        Me.TotalKmiaShra_CostQema.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TotalKmiaShra_CostQema.Name = "TotalKmiaShra_CostQema"
        Me.TotalKmiaShra_CostQema.Properties.Appearance.Options.UseFont = True
        Me.TotalKmiaShra_CostQema.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalKmiaShra_CostQema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TotalKmiaShra_CostQema.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalKmiaShra_CostQema.Properties.DisplayFormat.FormatString = "d"
        Me.TotalKmiaShra_CostQema.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalKmiaShra_CostQema.Properties.EditFormat.FormatString = "d"
        Me.TotalKmiaShra_CostQema.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalKmiaShra_CostQema.Properties.ReadOnly = True
        Me.TotalKmiaShra_CostQema.Size = New System.Drawing.Size(175, 22)
        Me.TotalKmiaShra_CostQema.TabIndex = 62
        Me.TotalKmiaShra_CostQema.TabStop = False
        '
        'TotalKmiaPay_CostQema
        '
        Me.TotalKmiaPay_CostQema.EditValue = ""
        Me.TotalKmiaPay_CostQema.Location = New System.Drawing.Point(297, 5)
        Me.TotalKmiaPay_CostQema.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TotalKmiaPay_CostQema.Name = "TotalKmiaPay_CostQema"
        Me.TotalKmiaPay_CostQema.Properties.Appearance.Options.UseFont = True
        Me.TotalKmiaPay_CostQema.Properties.Appearance.Options.UseTextOptions = True
        Me.TotalKmiaPay_CostQema.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TotalKmiaPay_CostQema.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TotalKmiaPay_CostQema.Properties.DisplayFormat.FormatString = "d"
        Me.TotalKmiaPay_CostQema.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.TotalKmiaPay_CostQema.Properties.EditFormat.FormatString = "d"
        Me.TotalKmiaPay_CostQema.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
    End Sub

End Class
