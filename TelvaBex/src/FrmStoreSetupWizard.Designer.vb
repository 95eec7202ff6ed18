<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmStoreSetupWizard
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmStoreSetupWizard))
        components = New System.ComponentModel.Container()
        HeaderLabel = New DevExpress.XtraEditors.LabelControl()
        DescriptionLabel = New DevExpress.XtraEditors.LabelControl()
        Body = New Panel()
        Steps = New DevExpress.XtraTab.XtraTabControl()
        BooksPage = New DevExpress.XtraTab.XtraTabPage()
        ConnectionPage = New DevExpress.XtraTab.XtraTabPage()
        ItemsPage = New DevExpress.XtraTab.XtraTabPage()
        BooksGroup = New DevExpress.XtraEditors.GroupControl()
        ConnectionGroup = New DevExpress.XtraEditors.GroupControl()
        ItemsGroup = New DevExpress.XtraEditors.GroupControl()
        BooksGrid = New TableLayoutPanel()
        ConnectionGrid = New TableLayoutPanel()
        ItemsGrid = New TableLayoutPanel()
        StoreChoice = New SilaStoreChoice()
        SalesChoice = New SilaStoreChoice()
        PreliminaryChoice = New SilaStoreChoice()
        GuestLookup = New VelratoStoreLookup()
        GuestPriceChoice = New SilaStorePriceChoice(False)
        MemberPriceChoice = New SilaStorePriceChoice(False)
        BooksNote = New DevExpress.XtraEditors.LabelControl()
        PasteBox = New DevExpress.XtraEditors.MemoEdit()
        EndpointEdit = New DevExpress.XtraEditors.TextEdit()
        KeyEdit = New DevExpress.XtraEditors.TextEdit()
        SecretEdit = New DevExpress.XtraEditors.TextEdit()
        AllowLocalToggle = New DevExpress.XtraEditors.ToggleSwitch()
        TestResultLabel = New DevExpress.XtraEditors.LabelControl()
        ConnectionNote = New DevExpress.XtraEditors.LabelControl()
        ModeChoice = New DevExpress.XtraEditors.RadioGroup()
        PublishedLabel = New DevExpress.XtraEditors.LabelControl()
        MatchedCheck = New DevExpress.XtraEditors.CheckEdit()
        ItemsNote = New DevExpress.XtraEditors.LabelControl()
        StatusLabel = New DevExpress.XtraEditors.LabelControl()
        Commands = New TableLayoutPanel()
        NextButton = New DevExpress.XtraEditors.SimpleButton()
        FinishButton = New DevExpress.XtraEditors.SimpleButton()
        TestButton = New DevExpress.XtraEditors.SimpleButton()
        ImportButton = New DevExpress.XtraEditors.SimpleButton()
        BulkButton = New DevExpress.XtraEditors.SimpleButton()
        BackButton = New DevExpress.XtraEditors.SimpleButton()
        CType(Steps, System.ComponentModel.ISupportInitialize).BeginInit()
        Steps.SuspendLayout()
        Body.SuspendLayout()
        Commands.SuspendLayout()
        SuspendLayout()
        ' 
        ' HeaderLabel
        ' 
        SilaStoreChrome.ConfigureHeader(HeaderLabel, "HeaderLabel", "المتجر الإلكتروني | تهيئة المتجر")
        ' 
        ' DescriptionLabel
        ' 
        SilaStoreChrome.ConfigureDescription(DescriptionLabel, "DescriptionLabel", "ثلاث خطوات: الدفاتر والمخزن والحساب، ثم الربط بالمتجر بلصق واحد واختبار حقيقي، ثم الأصناف المنشورة.")
        ' 
        ' Body
        ' 
        SilaStoreChrome.ConfigureBody(Body, "Body")
        ' 
        ' Steps
        ' 
        Steps.Name = "Steps"
        Steps.Dock = DockStyle.Fill
        ' 
        ' BooksPage
        ' 
        SilaStoreChrome.ConfigurePage(BooksPage, "BooksPage", "1. الدفاتر والمخزن والحساب", "TabBooksSvg", resources)
        ' 
        ' ConnectionPage
        ' 
        SilaStoreChrome.ConfigurePage(ConnectionPage, "ConnectionPage", "2. الربط بالمتجر", "TabConnectionSvg", resources)
        ' 
        ' ItemsPage
        ' 
        SilaStoreChrome.ConfigurePage(ItemsPage, "ItemsPage", "3. الأصناف المنشورة", "TabItemsSvg", resources)
        ' 
        ' Steps
        ' 
        Steps.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {BooksPage, ConnectionPage, ItemsPage})
        Steps.SelectedTabPage = BooksPage
        ' 
        ' BooksGroup
        ' 
        Dim booksRows As Integer() = {34, 34, 34, 52}
        SilaStoreChrome.ConfigureGroup(BooksGroup, "BooksGroup", "ما يحتاجه طلب المتجر في سيلا (عرض سعر يعتمده الموظف)", booksRows)
        ' 
        ' BooksGrid
        ' 
        SilaStoreChrome.ConfigurePairs(BooksGrid, "BooksGrid", 2, 130, booksRows)
        ' 
        ' StoreChoice
        ' 
        StoreChoice.Name = "StoreChoice"
        SilaStoreChrome.PlaceField(BooksGrid, "مخزن المتجر :", StoreChoice, 0, 0, 1)
        ' 
        ' SalesChoice
        ' 
        SalesChoice.Name = "SalesChoice"
        SilaStoreChrome.PlaceField(BooksGrid, "دفتر المبيعات :", SalesChoice, 1, 0, 1)
        ' 
        ' PreliminaryChoice
        ' 
        PreliminaryChoice.Name = "PreliminaryChoice"
        SilaStoreChrome.PlaceField(BooksGrid, "دفتر المبدئيات :", PreliminaryChoice, 0, 1, 1)
        ' 
        ' GuestLookup
        ' 
        GuestLookup.Name = "GuestLookup"
        SilaStoreChrome.PlaceField(BooksGrid, "حساب ضيف المتجر :", GuestLookup, 1, 1, 1)
        ' 
        ' GuestPriceChoice
        ' 
        GuestPriceChoice.Name = "GuestPriceChoice"
        SilaStoreChrome.PlaceField(BooksGrid, "سعر الضيف :", GuestPriceChoice, 0, 2, 1)
        ' 
        ' MemberPriceChoice
        ' 
        MemberPriceChoice.Name = "MemberPriceChoice"
        SilaStoreChrome.PlaceField(BooksGrid, "سعر المسجل :", MemberPriceChoice, 1, 2, 1)
        ' 
        ' BooksNote
        ' 
        SilaStoreChrome.ConfigureNote(BooksNote, "BooksNote", "دفتر المبيعات يحدد حسابات الترحيل، فلا يُنشأ تلقائيًا. دفتر «مبدئيات المتجر» يُنشأ نسخةً منه عند الحاجة، وحساب «عملاء المتجر الإلكتروني» يُنشأ تحت حساب العملاء. لا يُنشأ شيء قبل «التالي» وتأكيدك.")
        SilaStoreChrome.PlaceWide(BooksGrid, BooksNote, 3)
        ' 
        ' BooksGroup
        ' 
        BooksGroup.Controls.Add(BooksGrid)
        ' 
        ' BooksPage
        ' 
        BooksPage.Controls.Add(BooksGroup)
        ' 
        ' ConnectionGroup
        ' 
        Dim connectionRows As Integer() = {78, 34, 34, 34, 48, 64}
        SilaStoreChrome.ConfigureGroup(ConnectionGroup, "ConnectionGroup", "بيانات الربط من صفحة الموصل في لوحة المتجر", connectionRows)
        ' 
        ' ConnectionGrid
        ' 
        SilaStoreChrome.ConfigurePairs(ConnectionGrid, "ConnectionGrid", 2, 130, connectionRows)
        ' 
        ' PasteBox
        ' 
        PasteBox.Name = "PasteBox"
        PasteBox.Properties.NullValuePrompt = "الصق هنا صفحة الموصل كما هي (Endpoint URL و Key ID و Signing secret)؛ تتوزع القيم الثلاث وحدها"
        PasteBox.Properties.NullValuePromptShowForEmptyValue = True
        PasteBox.Properties.ScrollBars = ScrollBars.Vertical
        SilaStoreChrome.PlaceField(ConnectionGrid, "النص الملصوق :", PasteBox, 0, 0, 2)
        ' 
        ' EndpointEdit
        ' 
        SilaStoreChrome.ConfigureText(EndpointEdit, "EndpointEdit", "mystore.shop.example", True, False)
        EndpointEdit.ToolTip = "اكتب نطاق متجرك فقط، ويكمل سيلا رابط الاستقبال وحده عند مغادرة الخانة."
        SilaStoreChrome.PlaceField(ConnectionGrid, "نطاق المتجر :", EndpointEdit, 0, 1, 2)
        ' 
        ' KeyEdit
        ' 
        SilaStoreChrome.ConfigureText(KeyEdit, "KeyEdit", "Key ID", True, False)
        SilaStoreChrome.PlaceField(ConnectionGrid, "معرف الموصل :", KeyEdit, 0, 2, 1)
        ' 
        ' SecretEdit
        ' 
        SilaStoreChrome.ConfigureText(SecretEdit, "SecretEdit", "Signing secret", True, False)
        SecretEdit.Properties.UseSystemPasswordChar = True
        SilaStoreChrome.PlaceField(ConnectionGrid, "مفتاح التوقيع :", SecretEdit, 1, 2, 1)
        ' 
        ' AllowLocalToggle
        ' 
        SilaStoreChrome.PlaceToggle(ConnectionGrid, AllowLocalToggle, "AllowLocalToggle", "متجر تجريبي على هذا الجهاز (http محلي فقط)", 0, 3)
        ' 
        ' TestResultLabel
        ' 
        SilaStoreChrome.ConfigureNote(TestResultLabel, "TestResultLabel", "")
        SilaStoreChrome.PlaceWide(ConnectionGrid, TestResultLabel, 4)
        ' 
        ' ConnectionNote
        ' 
        SilaStoreChrome.ConfigureNote(ConnectionNote, "ConnectionNote", "يكفي نطاق متجرك ويكمل سيلا الرابط. في لوحة المتجر: الموصل (Desktop connector) ← «Generate / rotate secret» ← انسخ الصفحة كلها والصقها هنا. «اختبار الاتصال» يرسل رسالة اختبار موقّعة لا تغيّر شيئًا في المتجر. المفتاح يُحفظ مشفرًا على هذا الجهاز فقط.")
        SilaStoreChrome.PlaceWide(ConnectionGrid, ConnectionNote, 5)
        ' 
        ' ConnectionGroup
        ' 
        ConnectionGroup.Controls.Add(ConnectionGrid)
        ' 
        ' ConnectionPage
        ' 
        ConnectionPage.Controls.Add(ConnectionGroup)
        ' 
        ' ItemsGroup
        ' 
        Dim itemsRows As Integer() = {64, 34, 34, 52}
        SilaStoreChrome.ConfigureGroup(ItemsGroup, "ItemsGroup", "الأصناف المنشورة: سيلا مصدر الأصناف والأسعار والصور والمخزون", itemsRows)
        ' 
        ' ItemsGrid
        ' 
        SilaStoreChrome.ConfigurePairs(ItemsGrid, "ItemsGrid", 2, 130, itemsRows)
        ' 
        ' ModeChoice
        ' 
        ModeChoice.Name = "ModeChoice"
        ModeChoice.Properties.Columns = 1
        ModeChoice.Properties.Items.AddRange(New DevExpress.XtraEditors.Controls.RadioGroupItem() {New DevExpress.XtraEditors.Controls.RadioGroupItem(1, "متجر جديد: لا توجد أصناف منشورة في المتجر بعد"), New DevExpress.XtraEditors.Controls.RadioGroupItem(2, "متجر قائم: أطابق الأصناف المنشورة فيه مع سيلا (ملف CSV)")})
        SilaStoreChrome.PlaceField(ItemsGrid, "حالة المتجر :", ModeChoice, 0, 0, 2)
        ' 
        ' PublishedLabel
        ' 
        SilaStoreChrome.ConfigureValue(PublishedLabel, "PublishedLabel")
        SilaStoreChrome.PlaceField(ItemsGrid, "الأصناف المنشورة :", PublishedLabel, 0, 1, 2)
        ' 
        ' MatchedCheck
        ' 
        SilaStoreChrome.PlaceCheck(ItemsGrid, MatchedCheck, "MatchedCheck", "تمت مطابقة الأصناف المنشورة في المتجر مع سيلا", 0, 2, 2)
        ' 
        ' ItemsNote
        ' 
        SilaStoreChrome.ConfigureNote(ItemsNote, "ItemsNote", "«إنهاء وتفعيل» يفحص كل الشروط، ويفعّل التكامل، ويطلب مزامنة الكتالوج كاملة. إن نقص شيء يبقى التكامل معطلًا ويظهر أول ما ينقص في سطر الحالة.")
        SilaStoreChrome.PlaceWide(ItemsGrid, ItemsNote, 3)
        ' 
        ' ItemsGroup
        ' 
        ItemsGroup.Controls.Add(ItemsGrid)
        ' 
        ' ItemsPage
        ' 
        ItemsPage.Controls.Add(ItemsGroup)
        ' 
        ' Body
        ' 
        Body.Controls.Add(Steps)
        ' 
        ' StatusLabel
        ' 
        SilaStoreChrome.ConfigureStatus(StatusLabel, "StatusLabel", "")
        ' 
        ' NextButton
        ' 
        SilaStoreChrome.ConfigureCommand(NextButton, "NextButton", "التالي", "حفظ هذه الخطوة والانتقال إلى التالية", "NextSvg", resources, 130)
        ' 
        ' FinishButton
        ' 
        SilaStoreChrome.ConfigureCommand(FinishButton, "FinishButton", "إنهاء وتفعيل", "فحص الشروط وتفعيل التكامل وطلب مزامنة الكتالوج", "FinishSvg", resources, 130)
        ' 
        ' TestButton
        ' 
        SilaStoreChrome.ConfigureCommand(TestButton, "TestButton", "اختبار الاتصال", "إرسال رسالة اختبار موقّعة إلى المتجر لا تغيّر شيئًا فيه", "TestSvg", resources, 130)
        ' 
        ' ImportButton
        ' 
        SilaStoreChrome.ConfigureCommand(ImportButton, "ImportButton", "استيراد المطابقة", "استيراد ملف CSV بالأصناف المنشورة في المتجر القائم (ItemID,Published,GuestPrice,MemberPrice,Threshold)", "ImportSvg", resources, 130)
        ' 
        ' BulkButton
        ' 
        SilaStoreChrome.ConfigureCommand(BulkButton, "BulkButton", "إدارة الأصناف", "نشر الأصناف وأسعارها وحد النفاد دفعة واحدة", "BulkSvg", resources, 130)
        ' 
        ' BackButton
        ' 
        SilaStoreChrome.ConfigureCommand(BackButton, "BackButton", "السابق", "العودة إلى الخطوة السابقة", "BackSvg", resources, 130)
        ' 
        ' Commands
        ' 
        SilaStoreChrome.ConfigureRail(Commands, "Commands", New Control() {NextButton, FinishButton, TestButton, ImportButton, BulkButton}, New Control() {BackButton})
        ' 
        ' Me
        ' 
        SilaStoreChrome.ApplyFormIdentity(Me, "FrmStoreSetupWizard", "المتجر الإلكتروني | تهيئة المتجر", New Size(920, 540), New Size(900, 540))
        Controls.Add(Body)
        Controls.Add(StatusLabel)
        Controls.Add(Commands)
        Controls.Add(DescriptionLabel)
        Controls.Add(HeaderLabel)
        KeyPreview = True
        MaximizeBox = False
        CType(Steps, System.ComponentModel.ISupportInitialize).EndInit()
        Steps.ResumeLayout(False)
        Body.ResumeLayout(False)
        Commands.ResumeLayout(False)
        ResumeLayout(False)
    End Sub

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As Panel
    Friend WithEvents Steps As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents BooksPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ConnectionPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ItemsPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents BooksGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ConnectionGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents ItemsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents BooksGrid As TableLayoutPanel
    Friend WithEvents ConnectionGrid As TableLayoutPanel
    Friend WithEvents ItemsGrid As TableLayoutPanel
    Friend WithEvents StoreChoice As SilaStoreChoice
    Friend WithEvents SalesChoice As SilaStoreChoice
    Friend WithEvents PreliminaryChoice As SilaStoreChoice
    Friend WithEvents GuestLookup As VelratoStoreLookup
    Friend WithEvents GuestPriceChoice As SilaStorePriceChoice
    Friend WithEvents MemberPriceChoice As SilaStorePriceChoice
    Friend WithEvents BooksNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PasteBox As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents EndpointEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents KeyEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SecretEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents AllowLocalToggle As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents TestResultLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ConnectionNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ModeChoice As DevExpress.XtraEditors.RadioGroup
    Friend WithEvents PublishedLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents MatchedCheck As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents ItemsNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As TableLayoutPanel
    Friend WithEvents NextButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents FinishButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TestButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ImportButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BulkButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BackButton As DevExpress.XtraEditors.SimpleButton
End Class
