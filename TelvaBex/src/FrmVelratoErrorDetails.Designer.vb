<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmVelratoErrorDetails
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(FrmVelratoErrorDetails))
        BtnOptions = New DevExpress.XtraEditors.DropDownButton()
        DetailsText = New DevExpress.XtraEditors.MemoEdit()
        OptionsManager = New DevExpress.XtraBars.BarManager(components)
        OptionsMenu = New DevExpress.XtraBars.PopupMenu(components)
        BtnCopy = New DevExpress.XtraBars.BarButtonItem()
        BtnSend = New DevExpress.XtraBars.BarButtonItem()
        BtnExport = New DevExpress.XtraBars.BarButtonItem()
        BtnDetails = New DevExpress.XtraBars.BarButtonItem()
        BtnFile = New DevExpress.XtraBars.BarButtonItem()
        BtnFolder = New DevExpress.XtraBars.BarButtonItem()
        CType(DetailsText.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(OptionsManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(OptionsMenu, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'BtnOptions
        '
        BtnOptions.Name = "BtnOptions"
        BtnOptions.Text = "موافق"
        BtnOptions.Size = New Size(97, 23)
        BtnOptions.Anchor = AnchorStyles.Bottom
        BtnOptions.ActAsDropDown = False
        BtnOptions.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        BtnOptions.ShowArrowButton = True
        BtnOptions.ToolTip = "المزيد من الخيارات"
        BtnOptions.AccessibleName = "موافق، والمزيد من الخيارات"
        BtnOptions.TabIndex = 1
        '
        'DetailsText
        '
        DetailsText.Name = "DetailsText"
        DetailsText.Size = New Size(620, 300)
        DetailsText.Properties.ReadOnly = True
        DetailsText.Properties.ScrollBars = ScrollBars.Both
        DetailsText.Properties.WordWrap = False
        DetailsText.RightToLeft = RightToLeft.No
        '
        'OptionsManager
        '
        OptionsManager.Items.AddRange(New DevExpress.XtraBars.BarItem() {BtnCopy, BtnSend, BtnExport, BtnDetails, BtnFile, BtnFolder})
        OptionsManager.MaxItemId = 6
        ConfigureProblemMenu(BtnCopy, "BtnCopy", "نسخ التفاصيل", "نسخ تفاصيل المشكلة للدعم الفني", "CopySvg", 0, resources)
        ConfigureProblemMenu(BtnSend, "BtnSend", "إرسال إلى الدعم", "يرسل البلاغ مع ملف المشكلة إلى الدعم في الخلفية ثم يظهر رقم التذكرة", "SendSvg", 1, resources)
        ConfigureProblemMenu(BtnExport, "BtnExport", "تصدير ZIP", "ملف واحد لهذه المشكلة باسم العميل وبياناته", "ExportSvg", 2, resources)
        ConfigureProblemMenu(BtnDetails, "BtnDetails", "التفاصيل", "قراءة التفاصيل الفنية عند الحاجة", "DetailsSvg", 3, resources)
        ConfigureProblemMenu(BtnFile, "BtnFile", "فتح الملف", "فتح ملف المشكلة المحفوظ", "FileSvg", 4, resources)
        ConfigureProblemMenu(BtnFolder, "BtnFolder", "فتح المجلد", "عرض مجلد ملف المشكلة أو حزمة التصدير", "FolderSvg", 5, resources)
        '
        'OptionsMenu
        '
        OptionsMenu.Manager = OptionsManager
        OptionsMenu.Name = "OptionsMenu"
        OptionsMenu.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {
            New DevExpress.XtraBars.LinkPersistInfo(BtnCopy),
            New DevExpress.XtraBars.LinkPersistInfo(BtnSend),
            New DevExpress.XtraBars.LinkPersistInfo(BtnExport),
            New DevExpress.XtraBars.LinkPersistInfo(BtnDetails, True),
            New DevExpress.XtraBars.LinkPersistInfo(BtnFile),
            New DevExpress.XtraBars.LinkPersistInfo(BtnFolder)})
        '
        'FrmVelratoErrorDetails
        '
        Font = New Font("Segoe UI", 9.0!)
        AutoScaleDimensions = New SizeF(7.0!, 15.0!)
        AutoScaleMode = AutoScaleMode.Font
        ShowInTaskbar = False
        CType(DetailsText.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(OptionsManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(OptionsMenu, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub

    Friend WithEvents BtnOptions As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents DetailsText As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents OptionsManager As DevExpress.XtraBars.BarManager
    Friend WithEvents OptionsMenu As DevExpress.XtraBars.PopupMenu
    Friend WithEvents BtnCopy As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnSend As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnExport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnDetails As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnFile As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BtnFolder As DevExpress.XtraBars.BarButtonItem
End Class
