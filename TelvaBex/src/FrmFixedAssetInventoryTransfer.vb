' Defines a DevExpress form whose fields hold the controls for moving stock between a fixed asset
' and an inventory item: ID text boxes paired with name combo boxes for the item and store, spin
' editors for quantity and useful life in months, a date, a note and four action buttons. The
' constructor runs InitializeComponent, and Dispose releases the shared components container
' before the base form.
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmFixedAssetInventoryTransfer
    Inherits DevExpress.XtraEditors.XtraForm

    Private Const PermissionName As String = "BarFixedAssetInventoryTransfer"

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The managed components are released only on an explicit Dispose call, not on
        ' finalization, and the null check covers a form that has no components container.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' This runs in both cases, so the base form always gets to release its own resources.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents AssetToInventoryItemID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents AssetToInventoryItemName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblAssetToInventoryStoreID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AssetToInventoryStoreID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents AssetToInventoryStoreName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblAssetToInventoryQty As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AssetToInventoryQty As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents lblAssetToInventoryDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AssetToInventoryDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents lblTransferNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TransferNote As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAssetToInventory As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnConvertToAsset As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents UsefulLifeMonths As DevExpress.XtraEditors.SpinEdit
End Class
