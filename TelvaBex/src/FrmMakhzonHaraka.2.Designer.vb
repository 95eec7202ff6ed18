Partial Class FrmMakhzonHaraka
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart3()
        Me.colCorrectionEffectiveDate.Width = 110
        '
        'colFormType_Number
        '
        Me.colFormType_Number.Caption = "رمز نوع الحركة"
        Me.colFormType_Number.FieldName = "FormType_Number"
        Me.colFormType_Number.Name = "colFormType_Number"
        Me.colFormType_Number.OptionsColumn.AllowEdit = False
        Me.colFormType_Number.OptionsColumn.AllowShowHide = False
        Me.colFormType_Number.OptionsColumn.ReadOnly = True
        '
        'colFatoraID
        '
        Me.colFatoraID.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraID.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraID.Caption = "الرقم الآلي"
        Me.colFatoraID.FieldName = "FatoraID"
        Me.colFatoraID.MinWidth = 90
        Me.colFatoraID.Name = "colFatoraID"
        Me.colFatoraID.OptionsColumn.AllowFocus = False
        Me.colFatoraID.OptionsColumn.ReadOnly = True
        Me.colFatoraID.Visible = False
        Me.colFatoraID.Width = 90
        '
        'colDocumentNo
        '
        Me.colDocumentNo.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentNo.Caption = "رقم المستند"
        Me.colDocumentNo.FieldName = "DocumentNo"
        Me.colDocumentNo.MinWidth = 90
        Me.colDocumentNo.Name = "colDocumentNo"
        Me.colDocumentNo.OptionsColumn.AllowFocus = False
        Me.colDocumentNo.OptionsColumn.AllowShowHide = False
        Me.colDocumentNo.OptionsColumn.ReadOnly = True
        Me.colDocumentNo.Visible = True
        Me.colDocumentNo.VisibleIndex = 2
        Me.colDocumentNo.Width = 90
        '
        'colDocumentTypeName
        '
        Me.colDocumentTypeName.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentTypeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentTypeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentTypeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentTypeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentTypeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentTypeName.Caption = "نوع المستند"
        Me.colDocumentTypeName.FieldName = "DocumentTypeName"
        Me.colDocumentTypeName.MinWidth = 90
        Me.colDocumentTypeName.Name = "colDocumentTypeName"
        Me.colDocumentTypeName.OptionsColumn.AllowFocus = False
        Me.colDocumentTypeName.OptionsColumn.ReadOnly = True
        Me.colDocumentTypeName.Visible = True
        Me.colDocumentTypeName.VisibleIndex = 1
        Me.colDocumentTypeName.Width = 110
        '
        'colItemID
        '
        Me.colItemID.AppearanceCell.Options.UseTextOptions = True
        Me.colItemID.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemID.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemID.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemID.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemID.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemID.Caption = "رقم الصنف"
        Me.colItemID.FieldName = "ItemID"
        Me.colItemID.MinWidth = 90
        Me.colItemID.Name = "colItemID"
        Me.colItemID.OptionsColumn.AllowFocus = False
        Me.colItemID.OptionsColumn.ReadOnly = True
        Me.colItemID.Visible = True
        Me.colItemID.VisibleIndex = 5
        Me.colItemID.Width = 90
        '
        'colItemCode
        '
        Me.colItemCode.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCode.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCode.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCode.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCode.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCode.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCode.Caption = "كود الصنف"
        Me.colItemCode.FieldName = "ItemCode"
        Me.colItemCode.MinWidth = 90
        Me.colItemCode.Name = "colItemCode"
        Me.colItemCode.OptionsColumn.AllowFocus = False
        Me.colItemCode.OptionsColumn.ReadOnly = True
        Me.colItemCode.Visible = False
        Me.colItemCode.Width = 100
        '
        'colItemCardBarcode
        '
        Me.colItemCardBarcode.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCardBarcode.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCardBarcode.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCardBarcode.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCardBarcode.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCardBarcode.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCardBarcode.Caption = "باركود الصنف"
        Me.colItemCardBarcode.FieldName = "ItemCardBarcode"
        Me.colItemCardBarcode.MinWidth = 90
        Me.colItemCardBarcode.Name = "colItemCardBarcode"
        Me.colItemCardBarcode.OptionsColumn.AllowFocus = False
        Me.colItemCardBarcode.OptionsColumn.ReadOnly = True
        Me.colItemCardBarcode.Visible = False
        Me.colItemCardBarcode.Width = 110
        '
        'colItemCardAlwasf
        '
        Me.colItemCardAlwasf.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCardAlwasf.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCardAlwasf.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCardAlwasf.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCardAlwasf.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCardAlwasf.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCardAlwasf.Caption = "وصف الصنف"
        Me.colItemCardAlwasf.FieldName = "ItemCardAlwasf"
        Me.colItemCardAlwasf.MinWidth = 90
        Me.colItemCardAlwasf.Name = "colItemCardAlwasf"
        Me.colItemCardAlwasf.OptionsColumn.AllowFocus = False
        Me.colItemCardAlwasf.OptionsColumn.ReadOnly = True
        Me.colItemCardAlwasf.Visible = False
        Me.colItemCardAlwasf.Width = 140
        '
        'colItemCardSecondName
        '
        Me.colItemCardSecondName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCardSecondName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCardSecondName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCardSecondName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCardSecondName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCardSecondName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCardSecondName.Caption = "الاسم الثاني للصنف"
        Me.colItemCardSecondName.FieldName = "ItemCardSecondName"
        Me.colItemCardSecondName.MinWidth = 90
        Me.colItemCardSecondName.Name = "colItemCardSecondName"
        Me.colItemCardSecondName.OptionsColumn.AllowFocus = False
        Me.colItemCardSecondName.OptionsColumn.ReadOnly = True
        Me.colItemCardSecondName.Visible = False
        Me.colItemCardSecondName.Width = 120
        '
        'colItemCardPartNumber
        '
        Me.colItemCardPartNumber.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCardPartNumber.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCardPartNumber.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCardPartNumber.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCardPartNumber.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCardPartNumber.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCardPartNumber.Caption = "رقم القطعة"
        Me.colItemCardPartNumber.FieldName = "ItemCardPartNumber"
        Me.colItemCardPartNumber.MinWidth = 90
        Me.colItemCardPartNumber.Name = "colItemCardPartNumber"
        Me.colItemCardPartNumber.OptionsColumn.AllowFocus = False
        Me.colItemCardPartNumber.OptionsColumn.ReadOnly = True
        Me.colItemCardPartNumber.Visible = False
        Me.colItemCardPartNumber.Width = 110
        '
        'colItemCardModel
        '
        Me.colItemCardModel.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCardModel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCardModel.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCardModel.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCardModel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCardModel.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCardModel.Caption = "الموديل"
        Me.colItemCardModel.FieldName = "ItemCardModel"
        Me.colItemCardModel.MinWidth = 90
        Me.colItemCardModel.Name = "colItemCardModel"
        Me.colItemCardModel.OptionsColumn.AllowFocus = False
        Me.colItemCardModel.OptionsColumn.ReadOnly = True
        Me.colItemCardModel.Visible = False
        Me.colItemCardModel.Width = 100
        '
        'colItemCardMadeYear
        '
        Me.colItemCardMadeYear.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCardMadeYear.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCardMadeYear.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCardMadeYear.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCardMadeYear.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCardMadeYear.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCardMadeYear.Caption = "سنة الصنع"
        Me.colItemCardMadeYear.FieldName = "ItemCardMadeYear"
        Me.colItemCardMadeYear.MinWidth = 90
        Me.colItemCardMadeYear.Name = "colItemCardMadeYear"
        Me.colItemCardMadeYear.OptionsColumn.AllowFocus = False
        Me.colItemCardMadeYear.OptionsColumn.ReadOnly = True
        Me.colItemCardMadeYear.Visible = False
        Me.colItemCardMadeYear.Width = 90
        '
        'colItemCardStoreNote
        '
        Me.colItemCardStoreNote.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCardStoreNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCardStoreNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCardStoreNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCardStoreNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCardStoreNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCardStoreNote.Caption = "مكان التخزين"
        Me.colItemCardStoreNote.FieldName = "ItemCardStoreNote"
        Me.colItemCardStoreNote.MinWidth = 90
        Me.colItemCardStoreNote.Name = "colItemCardStoreNote"
        Me.colItemCardStoreNote.OptionsColumn.AllowFocus = False
        Me.colItemCardStoreNote.OptionsColumn.ReadOnly = True
        Me.colItemCardStoreNote.Visible = False
        Me.colItemCardStoreNote.Width = 110
        '
        'colItemCardTradeNo
        '
        Me.colItemCardTradeNo.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCardTradeNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCardTradeNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCardTradeNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCardTradeNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCardTradeNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCardTradeNo.Caption = "الرقم التجاري"
        Me.colItemCardTradeNo.FieldName = "ItemCardTradeNo"
        Me.colItemCardTradeNo.MinWidth = 90
        Me.colItemCardTradeNo.Name = "colItemCardTradeNo"
        Me.colItemCardTradeNo.OptionsColumn.AllowFocus = False
        Me.colItemCardTradeNo.OptionsColumn.ReadOnly = True
        Me.colItemCardTradeNo.Visible = False
        Me.colItemCardTradeNo.Width = 110
        '
        'colItemOnPay
        '
        Me.colItemOnPay.AppearanceCell.Options.UseTextOptions = True
        Me.colItemOnPay.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemOnPay.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemOnPay.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemOnPay.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemOnPay.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemOnPay.Caption = "هذا الصنف على المبيع"
        Me.colItemOnPay.FieldName = "ItemOnPay"
        Me.colItemOnPay.MinWidth = 90
        Me.colItemOnPay.Name = "colItemOnPay"
        Me.colItemOnPay.OptionsColumn.AllowFocus = False
        Me.colItemOnPay.OptionsColumn.ReadOnly = True
        Me.colItemOnPay.Visible = False
        Me.colItemOnPay.Width = 110
        '
        'colItemCategory
        '
        Me.colItemCategory.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCategory.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCategory.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCategory.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCategory.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCategory.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCategory.Caption = "الفئة"
        Me.colItemCategory.FieldName = "ItemCategory"
        Me.colItemCategory.MinWidth = 140
        Me.colItemCategory.Name = "colItemCategory"
        Me.colItemCategory.OptionsColumn.AllowFocus = False
        Me.colItemCategory.OptionsColumn.ReadOnly = True
        Me.colItemCategory.Visible = False
        Me.colItemCategory.Width = 110
        '
        'colItemGroup
        '
        Me.colItemGroup.AppearanceCell.Options.UseTextOptions = True
        Me.colItemGroup.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemGroup.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemGroup.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemGroup.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemGroup.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemGroup.Caption = "المجموعة"
        Me.colItemGroup.FieldName = "ItemFilterGroup"
        Me.colItemGroup.MinWidth = 100
        Me.colItemGroup.Name = "colItemGroup"
        Me.colItemGroup.OptionsColumn.AllowFocus = False
        Me.colItemGroup.OptionsColumn.ReadOnly = True
        Me.colItemGroup.Visible = False
        Me.colItemGroup.Width = 110
        '
        'colItemAltasnef
        '
        Me.colItemAltasnef.AppearanceCell.Options.UseTextOptions = True
        Me.colItemAltasnef.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAltasnef.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAltasnef.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemAltasnef.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAltasnef.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAltasnef.Caption = "التصنيف"
        Me.colItemAltasnef.FieldName = "ItemFilterClassification"
        Me.colItemAltasnef.MinWidth = 100
        Me.colItemAltasnef.Name = "colItemAltasnef"
        Me.colItemAltasnef.OptionsColumn.AllowFocus = False
        Me.colItemAltasnef.OptionsColumn.ReadOnly = True
        Me.colItemAltasnef.Visible = False
        Me.colItemAltasnef.Width = 110
        '
        'colItemCategoryID
        '
        Me.colItemCategoryID.Caption = "رقم فئة الصنف"
        Me.colItemCategoryID.FieldName = "ItemCategoryID"
        Me.colItemCategoryID.Name = "colItemCategoryID"
        Me.colItemCategoryID.OptionsColumn.AllowFocus = False
        Me.colItemCategoryID.OptionsColumn.AllowShowHide = False
        Me.colItemCategoryID.OptionsColumn.ReadOnly = True
        Me.colItemCategoryID.OptionsColumn.ShowInCustomizationForm = False
        '
        'colItemGroupID
        '
        Me.colItemGroupID.Caption = "رقم مجموعة الصنف"
        Me.colItemGroupID.FieldName = "ItemFilterGroupID"
        Me.colItemGroupID.Name = "colItemGroupID"
        Me.colItemGroupID.OptionsColumn.AllowFocus = False
        Me.colItemGroupID.OptionsColumn.AllowShowHide = False
        Me.colItemGroupID.OptionsColumn.ReadOnly = True
        Me.colItemGroupID.OptionsColumn.ShowInCustomizationForm = False
        '
        'colItemClassificationID
        '
        Me.colItemClassificationID.Caption = "رقم تصنيف الصنف"
        Me.colItemClassificationID.FieldName = "ItemFilterClassificationID"
        Me.colItemClassificationID.Name = "colItemClassificationID"
        Me.colItemClassificationID.OptionsColumn.AllowFocus = False
        Me.colItemClassificationID.OptionsColumn.AllowShowHide = False
        Me.colItemClassificationID.OptionsColumn.ReadOnly = True
        Me.colItemClassificationID.OptionsColumn.ShowInCustomizationForm = False
        '
        'colItemName
        '
        Me.colItemName.AppearanceCell.Options.UseTextOptions = True
        Me.colItemName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemName.Caption = "اسم الصنف"
        Me.colItemName.FieldName = "ItemName"
        Me.colItemName.Name = "colItemName"
        Me.colItemName.OptionsColumn.AllowFocus = False
        Me.colItemName.OptionsColumn.ReadOnly = True
        Me.colItemName.Visible = True
        Me.colItemName.VisibleIndex = 6
        Me.colItemName.Width = 90
        '
        'colTreeName
        '
        Me.colTreeName.AppearanceCell.Options.UseTextOptions = True
        Me.colTreeName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName.AppearanceHeader.Options.UseTextOptions = True
        Me.colTreeName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colTreeName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colTreeName.Caption = "اسم الحساب"
        Me.colTreeName.FieldName = "TreeName"
        Me.colTreeName.MinWidth = 160
        Me.colTreeName.Name = "colTreeName"
        Me.colTreeName.Width = 200
        Me.colTreeName.Visible = True
        Me.colTreeName.VisibleIndex = 3
        Me.colTreeName.OptionsColumn.AllowFocus = False
        Me.colTreeName.OptionsColumn.ReadOnly = True
        '
        'colUnitName
        '
        Me.colUnitName.AppearanceCell.Options.UseTextOptions = True
        Me.colUnitName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUnitName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUnitName.AppearanceHeader.Options.UseTextOptions = True
        Me.colUnitName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colUnitName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colUnitName.Caption = "الوحدة"
        Me.colUnitName.FieldName = "UnitName"
        Me.colUnitName.MinWidth = 90
        Me.colUnitName.Name = "colUnitName"
        Me.colUnitName.Visible = True
        Me.colUnitName.VisibleIndex = 8
        Me.colUnitName.OptionsColumn.AllowFocus = False
        Me.colUnitName.OptionsColumn.ReadOnly = True
        Me.colUnitName.Width = 90
        '
        'colSlahiaDate
        '
        Me.colSlahiaDate.AppearanceCell.Options.UseTextOptions = True
        Me.colSlahiaDate.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSlahiaDate.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSlahiaDate.AppearanceHeader.Options.UseTextOptions = True
        Me.colSlahiaDate.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSlahiaDate.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSlahiaDate.Caption = "تاريخ الصلاحية"
        Me.colSlahiaDate.FieldName = "SlahiaDate"
        Me.colSlahiaDate.MinWidth = 90
        Me.colSlahiaDate.Name = "colSlahiaDate"
        Me.colSlahiaDate.OptionsColumn.AllowFocus = False
        Me.colSlahiaDate.OptionsColumn.ReadOnly = True
        Me.colSlahiaDate.Width = 90
        '
        'colStoreName
        '
        Me.colStoreName.AppearanceCell.Options.UseTextOptions = True
        Me.colStoreName.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStoreName.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colStoreName.AppearanceHeader.Options.UseTextOptions = True
        Me.colStoreName.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colStoreName.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colStoreName.Caption = "المخزن"
        Me.colStoreName.FieldName = "StoreName"
        Me.colStoreName.MinWidth = 90
        Me.colStoreName.Name = "colStoreName"
        Me.colStoreName.Width = 110
        Me.colStoreName.OptionsColumn.AllowFocus = False
        Me.colStoreName.OptionsColumn.ReadOnly = True
        Me.colStoreName.Visible = True
        Me.colStoreName.VisibleIndex = 4
        '
        'colKmiaShra
        '
        Me.colKmiaShra.AppearanceCell.Options.UseTextOptions = True
        Me.colKmiaShra.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaShra.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaShra.AppearanceHeader.Options.UseTextOptions = True
        Me.colKmiaShra.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaShra.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaShra.Caption = "الوارد"
        Me.colKmiaShra.FieldName = "KmiaShra"
        Me.colKmiaShra.MinWidth = 90
        Me.colKmiaShra.Name = "colKmiaShra"
        Me.colKmiaShra.OptionsColumn.AllowFocus = False
        Me.colKmiaShra.OptionsColumn.ReadOnly = True
        Me.colKmiaShra.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "KmiaShra", "{0:0.###}")})
        Me.colKmiaShra.Visible = True
        Me.colKmiaShra.VisibleIndex = 9
        Me.colKmiaShra.Width = 90
        '
        'colKmiaPay
        '
        Me.colKmiaPay.AppearanceCell.Options.UseTextOptions = True
        Me.colKmiaPay.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaPay.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaPay.AppearanceHeader.Options.UseTextOptions = True
        Me.colKmiaPay.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colKmiaPay.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colKmiaPay.Caption = "الصادر"
        Me.colKmiaPay.FieldName = "KmiaPay"
        Me.colKmiaPay.MinWidth = 90
        Me.colKmiaPay.Name = "colKmiaPay"
        Me.colKmiaPay.OptionsColumn.AllowFocus = False
        Me.colKmiaPay.OptionsColumn.ReadOnly = True
        Me.colKmiaPay.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "KmiaPay", "{0:0.###}")})
        Me.colKmiaPay.Visible = True
        Me.colKmiaPay.VisibleIndex = 10
        Me.colKmiaPay.Width = 90
        '
        'colMelsavel
        '
        Me.colMelsavel.AppearanceCell.Options.UseTextOptions = True
        Me.colMelsavel.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMelsavel.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMelsavel.AppearanceHeader.Options.UseTextOptions = True
        Me.colMelsavel.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colMelsavel.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colMelsavel.Caption = "الرصيد"
        Me.colMelsavel.FieldName = "Melsavel"
        Me.colMelsavel.MinWidth = 90
        Me.colMelsavel.Name = "colMelsavel"
        Me.colMelsavel.OptionsColumn.AllowFocus = False
        Me.colMelsavel.OptionsColumn.ReadOnly = True
        '
        'colSar
        '
        Me.colSar.AppearanceCell.Options.UseTextOptions = True
        Me.colSar.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSar.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSar.AppearanceHeader.Options.UseTextOptions = True
        Me.colSar.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSar.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSar.Caption = "السعر"
        Me.colSar.FieldName = "Sar"
        Me.colSar.MinWidth = 90
        Me.colSar.Name = "colSar"
        Me.colSar.OptionsColumn.AllowFocus = False
        Me.colSar.OptionsColumn.ReadOnly = True
        Me.colSar.Width = 90
        '
        'colSum
        '
        Me.colSum.AppearanceCell.Options.UseTextOptions = True
        Me.colSum.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSum.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSum.AppearanceHeader.Options.UseTextOptions = True
        Me.colSum.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSum.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSum.Caption = "القيمة"
        Me.colSum.FieldName = "Sum"
        Me.colSum.MinWidth = 90
        Me.colSum.Name = "colSum"
        Me.colSum.OptionsColumn.AllowFocus = False
        Me.colSum.OptionsColumn.ReadOnly = True
        Me.colSum.Visible = True
        Me.colSum.VisibleIndex = 11
        Me.colSum.Width = 90
        '
        'colItemCost
        '
        Me.colItemCost.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCost.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCost.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCost.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCost.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCost.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCost.Caption = "سعر التكلفة"
        Me.colItemCost.FieldName = "ItemCost"
        Me.colItemCost.MinWidth = 90
        Me.colItemCost.Name = "colItemCost"
        Me.colItemCost.OptionsColumn.AllowFocus = False
        Me.colItemCost.OptionsColumn.ReadOnly = True
        '
        'colItemCostSum
        '
        Me.colItemCostSum.AppearanceCell.Options.UseTextOptions = True
        Me.colItemCostSum.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCostSum.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCostSum.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemCostSum.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemCostSum.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemCostSum.Caption = "قيمة التكلفة"
        Me.colItemCostSum.FieldName = "ItemCostSum"
        Me.colItemCostSum.MinWidth = 90
        Me.colItemCostSum.Name = "colItemCostSum"
        Me.colItemCostSum.OptionsColumn.AllowFocus = False
        Me.colItemCostSum.OptionsColumn.ReadOnly = True
        '
        'colFatoraNote
        '
        Me.colFatoraNote.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraNote.Caption = "ملاحظات"
        Me.colFatoraNote.FieldName = "FatoraNote"
        Me.colFatoraNote.MinWidth = 90
        Me.colFatoraNote.MaxWidth = 200
        Me.colFatoraNote.Name = "colFatoraNote"
        Me.colFatoraNote.OptionsColumn.AllowFocus = False
        Me.colFatoraNote.OptionsColumn.ReadOnly = True
        Me.colFatoraNote.Visible = True
        Me.colFatoraNote.VisibleIndex = 12
        Me.colFatoraNote.Width = 150
        '
        'colFatoraDetailsNote
        '
        Me.colFatoraDetailsNote.AppearanceCell.Options.UseTextOptions = True
        Me.colFatoraDetailsNote.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraDetailsNote.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraDetailsNote.AppearanceHeader.Options.UseTextOptions = True
        Me.colFatoraDetailsNote.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colFatoraDetailsNote.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colFatoraDetailsNote.Caption = "البيان"
        Me.colFatoraDetailsNote.FieldName = "FatoraDetailsNote"
        Me.colFatoraDetailsNote.MinWidth = 90
        Me.colFatoraDetailsNote.Name = "colFatoraDetailsNote"
        Me.colFatoraDetailsNote.OptionsColumn.AllowFocus = False
        Me.colFatoraDetailsNote.OptionsColumn.ReadOnly = True
        '
        'colSilaMfgStatus
        '
        Me.colSilaMfgStatus.AppearanceCell.Options.UseTextOptions = True
        Me.colSilaMfgStatus.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSilaMfgStatus.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSilaMfgStatus.AppearanceHeader.Options.UseTextOptions = True
        Me.colSilaMfgStatus.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colSilaMfgStatus.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colSilaMfgStatus.Caption = "حالة التصنيع"
        Me.colSilaMfgStatus.FieldName = "SilaMfgStatus"
        Me.colSilaMfgStatus.MinWidth = 90
        Me.colSilaMfgStatus.Name = "colSilaMfgStatus"
        Me.colSilaMfgStatus.OptionsColumn.AllowEdit = False
        Me.colSilaMfgStatus.OptionsColumn.AllowFocus = False
        Me.colSilaMfgStatus.OptionsColumn.AllowShowHide = False
        Me.colSilaMfgStatus.OptionsColumn.ReadOnly = True
        Me.colSilaMfgStatus.Width = 100
        '
        'colDocumentType
        '
        Me.colDocumentType.AppearanceCell.Options.UseTextOptions = True
        Me.colDocumentType.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentType.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentType.AppearanceHeader.Options.UseTextOptions = True
        Me.colDocumentType.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colDocumentType.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colDocumentType.Caption = "رقم الدفتر"
        Me.colDocumentType.FieldName = "DocumentType"
        Me.colDocumentType.MinWidth = 17
        Me.colDocumentType.Name = "colDocumentType"
        Me.colDocumentType.OptionsColumn.AllowEdit = False
        Me.colDocumentType.OptionsColumn.AllowFocus = False
        Me.colDocumentType.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentType.OptionsColumn.AllowMove = False
        Me.colDocumentType.OptionsColumn.AllowShowHide = False
        Me.colDocumentType.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentType.OptionsColumn.ReadOnly = True
        Me.colDocumentType.Width = 64
        '
        'colDocumentWait
        '
        Me.colDocumentWait.Caption = "معلّقة"
        Me.colDocumentWait.FieldName = "DocumentWait"
        Me.colDocumentWait.Name = "colDocumentWait"
        Me.colDocumentWait.OptionsColumn.AllowEdit = False
        Me.colDocumentWait.OptionsColumn.AllowFocus = False
        Me.colDocumentWait.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentWait.OptionsColumn.AllowMove = False
        Me.colDocumentWait.OptionsColumn.AllowShowHide = False
        Me.colDocumentWait.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colDocumentWait.OptionsColumn.ReadOnly = True
        '
        'colFatoraType
        '
        Me.colFatoraType.Caption = "نوع الفاتورة"
        Me.colFatoraType.FieldName = "FatoraType"
        Me.colFatoraType.Name = "colFatoraType"
        Me.colFatoraType.OptionsColumn.AllowEdit = False
        Me.colFatoraType.OptionsColumn.AllowFocus = False
        Me.colFatoraType.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.[False]
        Me.colFatoraType.OptionsColumn.AllowMove = False
        Me.colFatoraType.OptionsColumn.AllowShowHide = False
        Me.colFatoraType.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.[False]
        Me.colFatoraType.OptionsColumn.ReadOnly = True
        '
        'colCarIDNo
        '
        Me.colCarIDNo.AppearanceCell.Options.UseTextOptions = True
        Me.colCarIDNo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarIDNo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarIDNo.AppearanceHeader.Options.UseTextOptions = True
        Me.colCarIDNo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarIDNo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarIDNo.Caption = "رقم الهيكل"
        Me.colCarIDNo.FieldName = "CarIDNo"
        Me.colCarIDNo.MinWidth = 90
        Me.colCarIDNo.Name = "colCarIDNo"
        Me.colCarIDNo.OptionsColumn.AllowFocus = False
        Me.colCarIDNo.OptionsColumn.AllowShowHide = False
        Me.colCarIDNo.OptionsColumn.ReadOnly = True
        Me.colCarIDNo.Visible = True
        Me.colCarIDNo.VisibleIndex = 7
        Me.colCarIDNo.Width = 90
        '
        'colCarColor
        '
        Me.colCarColor.AppearanceCell.Options.UseTextOptions = True
        Me.colCarColor.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarColor.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarColor.AppearanceHeader.Options.UseTextOptions = True
        Me.colCarColor.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarColor.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarColor.Caption = "لون السيارة"
        Me.colCarColor.FieldName = "CarColor"
        Me.colCarColor.Name = "colCarColor"
        Me.colCarColor.OptionsColumn.AllowFocus = False
        Me.colCarColor.OptionsColumn.AllowShowHide = False
        Me.colCarColor.OptionsColumn.ReadOnly = True
        '
        'colCarCountry
        '
        Me.colCarCountry.AppearanceCell.Options.UseTextOptions = True
        Me.colCarCountry.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarCountry.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarCountry.AppearanceHeader.Options.UseTextOptions = True
        Me.colCarCountry.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarCountry.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarCountry.Caption = "بلد الصنع"
        Me.colCarCountry.FieldName = "CarCountry"
        Me.colCarCountry.Name = "colCarCountry"
        Me.colCarCountry.OptionsColumn.AllowFocus = False
        Me.colCarCountry.OptionsColumn.AllowShowHide = False
        Me.colCarCountry.OptionsColumn.ReadOnly = True
        '
        'colCarMeter
        '
        Me.colCarMeter.AppearanceCell.Options.UseTextOptions = True
        Me.colCarMeter.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarMeter.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarMeter.AppearanceHeader.Options.UseTextOptions = True
        Me.colCarMeter.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarMeter.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarMeter.Caption = "قراءة العداد"
        Me.colCarMeter.FieldName = "CarMeter"
        Me.colCarMeter.Name = "colCarMeter"
        Me.colCarMeter.OptionsColumn.AllowFocus = False
        Me.colCarMeter.OptionsColumn.AllowShowHide = False
        Me.colCarMeter.OptionsColumn.ReadOnly = True
        '
        'colCarYearMade
        '
        Me.colCarYearMade.AppearanceCell.Options.UseTextOptions = True
        Me.colCarYearMade.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarYearMade.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarYearMade.AppearanceHeader.Options.UseTextOptions = True
        Me.colCarYearMade.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarYearMade.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarYearMade.Caption = "سنة الصنع"
        Me.colCarYearMade.FieldName = "CarYearMade"
        Me.colCarYearMade.Name = "colCarYearMade"
        Me.colCarYearMade.OptionsColumn.AllowFocus = False
        Me.colCarYearMade.OptionsColumn.AllowShowHide = False
        Me.colCarYearMade.OptionsColumn.ReadOnly = True
        '
        'colCarMoreInfo
        '
        Me.colCarMoreInfo.AppearanceCell.Options.UseTextOptions = True
        Me.colCarMoreInfo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarMoreInfo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarMoreInfo.AppearanceHeader.Options.UseTextOptions = True
        Me.colCarMoreInfo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarMoreInfo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarMoreInfo.Caption = "بيانات إضافية"
        Me.colCarMoreInfo.FieldName = "CarMoreInfo"
        Me.colCarMoreInfo.Name = "colCarMoreInfo"
        Me.colCarMoreInfo.OptionsColumn.AllowFocus = False
        Me.colCarMoreInfo.OptionsColumn.AllowShowHide = False
        Me.colCarMoreInfo.OptionsColumn.ReadOnly = True
        '
        'colCarStoreInfo
        '
        Me.colCarStoreInfo.AppearanceCell.Options.UseTextOptions = True
        Me.colCarStoreInfo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarStoreInfo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarStoreInfo.AppearanceHeader.Options.UseTextOptions = True
        Me.colCarStoreInfo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarStoreInfo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarStoreInfo.Caption = "بيانات عرض السيارة"
        Me.colCarStoreInfo.FieldName = "CarStoreInfo"
        Me.colCarStoreInfo.Name = "colCarStoreInfo"
        Me.colCarStoreInfo.OptionsColumn.AllowFocus = False
        Me.colCarStoreInfo.OptionsColumn.AllowShowHide = False
        Me.colCarStoreInfo.OptionsColumn.ReadOnly = True
        '
        'colCarHajezInfo
        '
        Me.colCarHajezInfo.AppearanceCell.Options.UseTextOptions = True
        Me.colCarHajezInfo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarHajezInfo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarHajezInfo.AppearanceHeader.Options.UseTextOptions = True
        Me.colCarHajezInfo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarHajezInfo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarHajezInfo.Caption = "بيانات حجز السيارة"
        Me.colCarHajezInfo.FieldName = "CarHajezInfo"
        Me.colCarHajezInfo.Name = "colCarHajezInfo"
        Me.colCarHajezInfo.OptionsColumn.AllowFocus = False
        Me.colCarHajezInfo.OptionsColumn.AllowShowHide = False
        Me.colCarHajezInfo.OptionsColumn.ReadOnly = True
        '
        'colCarSaleInfo
        '
        Me.colCarSaleInfo.AppearanceCell.Options.UseTextOptions = True
        Me.colCarSaleInfo.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarSaleInfo.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarSaleInfo.AppearanceHeader.Options.UseTextOptions = True
        Me.colCarSaleInfo.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colCarSaleInfo.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colCarSaleInfo.Caption = "بيانات بيع السيارة"
        Me.colCarSaleInfo.FieldName = "CarSaleInfo"
        Me.colCarSaleInfo.Name = "colCarSaleInfo"
        Me.colCarSaleInfo.OptionsColumn.AllowFocus = False
        Me.colCarSaleInfo.OptionsColumn.AllowShowHide = False
        Me.colCarSaleInfo.OptionsColumn.ReadOnly = True
        '
        'colItemKham1
        '
        Me.colItemKham1.AppearanceCell.Options.UseTextOptions = True
        Me.colItemKham1.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKham1.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKham1.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemKham1.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKham1.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKham1.Caption = "خام الطبقة الخارجية"
        Me.colItemKham1.FieldName = "ItemKham1"
        Me.colItemKham1.Name = "colItemKham1"
        Me.colItemKham1.OptionsColumn.AllowFocus = False
        Me.colItemKham1.OptionsColumn.AllowShowHide = False
        Me.colItemKham1.OptionsColumn.ReadOnly = True
        '
        'colItemKham2
        '
        Me.colItemKham2.AppearanceCell.Options.UseTextOptions = True
        Me.colItemKham2.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKham2.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKham2.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemKham2.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKham2.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKham2.Caption = "خام الطبقة الداخلية"
        Me.colItemKham2.FieldName = "ItemKham2"
        Me.colItemKham2.Name = "colItemKham2"
        Me.colItemKham2.OptionsColumn.AllowFocus = False
        Me.colItemKham2.OptionsColumn.AllowShowHide = False
        Me.colItemKham2.OptionsColumn.ReadOnly = True
        '
        'colItemKham3
        '
        Me.colItemKham3.AppearanceCell.Options.UseTextOptions = True
        Me.colItemKham3.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKham3.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKham3.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemKham3.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKham3.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKham3.Caption = "خام الزقزاق"
        Me.colItemKham3.FieldName = "ItemKham3"
        Me.colItemKham3.Name = "colItemKham3"
        Me.colItemKham3.OptionsColumn.AllowFocus = False
        Me.colItemKham3.OptionsColumn.AllowShowHide = False
        Me.colItemKham3.OptionsColumn.ReadOnly = True
        '
        'colItemKham1Wazn
        '
        Me.colItemKham1Wazn.AppearanceCell.Options.UseTextOptions = True
        Me.colItemKham1Wazn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKham1Wazn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKham1Wazn.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemKham1Wazn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKham1Wazn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKham1Wazn.Caption = "وزن خام الطبقة الخارجية"
        Me.colItemKham1Wazn.FieldName = "ItemKham1Wazn"
        Me.colItemKham1Wazn.Name = "colItemKham1Wazn"
        Me.colItemKham1Wazn.OptionsColumn.AllowFocus = False
        Me.colItemKham1Wazn.OptionsColumn.AllowShowHide = False
        Me.colItemKham1Wazn.OptionsColumn.ReadOnly = True
        '
        'colItemKham2Wazn
        '
        Me.colItemKham2Wazn.AppearanceCell.Options.UseTextOptions = True
        Me.colItemKham2Wazn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKham2Wazn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKham2Wazn.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemKham2Wazn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKham2Wazn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKham2Wazn.Caption = "وزن خام الطبقة الداخلية"
        Me.colItemKham2Wazn.FieldName = "ItemKham2Wazn"
        Me.colItemKham2Wazn.Name = "colItemKham2Wazn"
        Me.colItemKham2Wazn.OptionsColumn.AllowFocus = False
        Me.colItemKham2Wazn.OptionsColumn.AllowShowHide = False
        Me.colItemKham2Wazn.OptionsColumn.ReadOnly = True
        '
        'colItemKham3Wazn
        '
        Me.colItemKham3Wazn.AppearanceCell.Options.UseTextOptions = True
        Me.colItemKham3Wazn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKham3Wazn.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKham3Wazn.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemKham3Wazn.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemKham3Wazn.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemKham3Wazn.Caption = "وزن خام الزقزاق"
        Me.colItemKham3Wazn.FieldName = "ItemKham3Wazn"
        Me.colItemKham3Wazn.Name = "colItemKham3Wazn"
        Me.colItemKham3Wazn.OptionsColumn.AllowFocus = False
        Me.colItemKham3Wazn.OptionsColumn.AllowShowHide = False
        Me.colItemKham3Wazn.OptionsColumn.ReadOnly = True
        '
        'colItemTadlee
        '
        Me.colItemTadlee.AppearanceCell.Options.UseTextOptions = True
        Me.colItemTadlee.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemTadlee.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemTadlee.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemTadlee.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemTadlee.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemTadlee.Caption = "التظليع"
        Me.colItemTadlee.FieldName = "ItemTadlee"
        Me.colItemTadlee.Name = "colItemTadlee"
        Me.colItemTadlee.OptionsColumn.AllowFocus = False
        Me.colItemTadlee.OptionsColumn.AllowShowHide = False
        Me.colItemTadlee.OptionsColumn.ReadOnly = True
        '
        'colItemSenf
        '
        Me.colItemSenf.AppearanceCell.Options.UseTextOptions = True
        Me.colItemSenf.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSenf.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSenf.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemSenf.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemSenf.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemSenf.Caption = "صنف المنتج"
        Me.colItemSenf.FieldName = "ItemSenf"
        Me.colItemSenf.Name = "colItemSenf"
        Me.colItemSenf.OptionsColumn.AllowFocus = False
        Me.colItemSenf.OptionsColumn.AllowShowHide = False
        Me.colItemSenf.OptionsColumn.ReadOnly = True
        '
        'colItemAltol
        '
        Me.colItemAltol.AppearanceCell.Options.UseTextOptions = True
        Me.colItemAltol.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAltol.AppearanceCell.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAltol.AppearanceHeader.Options.UseTextOptions = True
        Me.colItemAltol.AppearanceHeader.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.colItemAltol.AppearanceHeader.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.colItemAltol.Caption = "الطول"
        Me.colItemAltol.FieldName = "ItemAltol"
        Me.colItemAltol.Name = "colItemAltol"
        Me.colItemAltol.OptionsColumn.AllowFocus = False
        Me.colItemAltol.OptionsColumn.AllowShowHide = False
        Me.colItemAltol.OptionsColumn.ReadOnly = True
        '
        'colItemAlard
        '
        Me.colItemAlard.AppearanceCell.Options.UseTextOptions = True
        Me.colItemAlard.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
    End Sub
End Class
