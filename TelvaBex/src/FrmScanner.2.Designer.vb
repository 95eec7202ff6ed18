Partial Class FrmScanner
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents GroupPanel As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GroupSearch As DevExpress.XtraEditors.TextEdit
    Friend WithEvents GroupFileText As DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit
    Friend WithEvents GroupFileIcons As DevExpress.Utils.ImageCollection
    Friend WithEvents GroupList As DevExpress.XtraTreeList.TreeList
    Friend WithEvents GroupCaption As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents GroupNameInput As DevExpress.XtraEditors.TextEdit
    Friend WithEvents GroupCreatePanel As TableLayoutPanel
    Friend WithEvents BtnGroupChild As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GroupIcons As DevExpress.Utils.SvgImageCollection
    Friend WithEvents GroupCommands As TableLayoutPanel
    Friend WithEvents BtnGroupNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnGroupRename As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnGroupDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnWhatsApp As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnGroups As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ArchiveRoot As TableLayoutPanel
    Friend WithEvents ArchiveTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ArchiveActions As FlowLayoutPanel
    Friend WithEvents ArchiveSplit As SplitContainer
    Friend WithEvents PreviewRoot As TableLayoutPanel
    Friend WithEvents PreviewActions As FlowLayoutPanel
    Friend WithEvents PreviewHost As Panel
    Friend WithEvents DocumentImage As DevExpress.XtraEditors.PictureEdit
    Friend WithEvents PdfPreview As DevExpress.XtraPdfViewer.PdfViewer
    Friend WithEvents WordPreview As DevExpress.XtraRichEdit.RichEditControl
    Friend WithEvents ExcelPreview As DevExpress.XtraSpreadsheet.SpreadsheetControl
    Friend WithEvents EmptyPreview As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ArchiveStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ArchiveBarManager As DevExpress.XtraBars.BarManager
    Friend WithEvents ArchiveMenu As DevExpress.XtraBars.PopupMenu
    Friend WithEvents BtnRecordAudio As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAttachment As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPaste As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPhoneUpload As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnScanMulti As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnVelratoScanner As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents selectSource As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnMore As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnApplyGroup As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnFit As DevExpress.XtraEditors.SimpleButton
End Class
