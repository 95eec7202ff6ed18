Partial Class FrmTreeStatic
    Inherits DevExpress.XtraEditors.XtraForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmTreeStatic))
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_Customer = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_Customer = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        Me.BtnNew = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnDelete = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnSave = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClassAuto = New DevExpress.XtraEditors.SimpleButton()
        Me.BtnClassSave = New DevExpress.XtraEditors.SimpleButton()
        Me.TabAccountClass = New DevExpress.XtraTab.XtraTabPage()
        Me.ClassGrid = New DevExpress.XtraGrid.GridControl()
        Me.ClassView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.ClassPickerEditor = New DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox()
        Me.ClassStatusLabel = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl2 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_Supplier = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_Supplier = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl3 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_Employee = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_Employee = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl4 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_Masrof = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_Masrof = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl5 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_Khazena = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_Khazena = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl6 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_Bank = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_Bank = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl7 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_TotalPay = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_TotalPay = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl8 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_MardodPay = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_MardodPay = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl9 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_TotalShra = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_TotalShra = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl10 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_MardodShra = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_MardodShra = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl11 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_AlKhasmAlMasmoh = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_AlKhasmAlMasmoh = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl12 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_AlKhasmAlMoktasab = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_AlKhasmAlMoktasab = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl13 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_MakhzonFirst = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_MakhzonFirst = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl14 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_Alrebah = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_Alrebah = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl15 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_AjezFaied = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_AjezFaied = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl16 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_EradKhazena = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_EradKhazena = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl17 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_Mandob = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_Mandob = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl18 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_MandobMasrof = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_MandobMasrof = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.SaveStatus = New TelvaBex.SilaSaveStatusBar()
        Me.XtraTabPage1 = New DevExpress.XtraTab.XtraTabPage()
        Me.GroupControl38 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_OtherDaen = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_OtherDaen = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl32 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_CurrencyRebah = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_CurrencyRebah = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl33 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_Moratabat = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_Moratabat = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl31 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_CurrencyKhasara = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_CurrencyKhasara = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl35 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_CardMasrof = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_CardMasrof = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl30 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_CardKhazena = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_CardKhazena = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl34 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_EradCard = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_EradCard = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl37 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_OtherMaden = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_OtherMaden = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl36 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_MakhzonLast = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_MakhzonLast = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.XtraTabPage2 = New DevExpress.XtraTab.XtraTabPage()
        Me.GroupControl26 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_AlKhasmAlMoktasab1 = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_AlKhasmAlMoktasab1 = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl25 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_AjezFaiedStore = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_AjezFaiedStore = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl24 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_CostSale = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_CostSale = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl23 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_Makhzon = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_Makhzon = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.XtraTabPage3 = New DevExpress.XtraTab.XtraTabPage()
        Me.GroupControl20 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_MawadCost = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_MawadCost = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl29 = New DevExpress.XtraEditors.GroupControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.WahadatAsasAltahmel = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl10 = New DevExpress.XtraEditors.LabelControl()
        Me.TreeID_AlmoqadaraCost = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_AlmoqadaraCost = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.EntajCostQema = New DevExpress.XtraEditors.TextEdit()
        Me.AsasAltahmel = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl16 = New DevExpress.XtraEditors.LabelControl()
        Me.GroupControl28 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_AlmohamalaCost = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_AlmohamalaCost = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl27 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_AlfealyaCost = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_AlfealyaCost = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl22 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_AlamalCost = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_AlamalCost = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl21 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_AltamCost = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_AltamCost = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl19 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_TahtAltashgelCost = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_TahtAltashgelCost = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.XtraTabPage4 = New DevExpress.XtraTab.XtraTabPage()
        Me.GroupControl43 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_HospitalDoctorNisba = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_HospitalDoctorNisba = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl42 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_HospitalOutsideEiada = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_HospitalOutsideEiada = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl41 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_HospitalEiada = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_HospitalEiada = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl40 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_HospitalDoctor = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_HospitalDoctor = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupControl39 = New DevExpress.XtraEditors.GroupControl()
        Me.TreeID_HospitalCompany = New DevExpress.XtraEditors.TextEdit()
        Me.TreeName_HospitalCompany = New DevExpress.XtraEditors.ComboBoxEdit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.TreeID_Customer.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_Customer.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelControl1.SuspendLayout()
        Me.TabAccountClass.SuspendLayout()
        CType(Me.ClassGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClassView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClassPickerEditor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl2.SuspendLayout()
        CType(Me.TreeID_Supplier.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_Supplier.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl3.SuspendLayout()
        CType(Me.TreeID_Employee.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_Employee.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl4.SuspendLayout()
        CType(Me.TreeID_Masrof.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_Masrof.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl5.SuspendLayout()
        CType(Me.TreeID_Khazena.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_Khazena.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl6.SuspendLayout()
        CType(Me.TreeID_Bank.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_Bank.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl7, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl7.SuspendLayout()
        CType(Me.TreeID_TotalPay.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_TotalPay.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl8, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl8.SuspendLayout()
        CType(Me.TreeID_MardodPay.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_MardodPay.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl9, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl9.SuspendLayout()
        CType(Me.TreeID_TotalShra.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_TotalShra.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl10, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl10.SuspendLayout()
        CType(Me.TreeID_MardodShra.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_MardodShra.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl11, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl11.SuspendLayout()
        CType(Me.TreeID_AlKhasmAlMasmoh.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_AlKhasmAlMasmoh.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl12, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl12.SuspendLayout()
        CType(Me.TreeID_AlKhasmAlMoktasab.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_AlKhasmAlMoktasab.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl13, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl13.SuspendLayout()
        CType(Me.TreeID_MakhzonFirst.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_MakhzonFirst.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl14, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl14.SuspendLayout()
        CType(Me.TreeID_Alrebah.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_Alrebah.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl15, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl15.SuspendLayout()
        CType(Me.TreeID_AjezFaied.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_AjezFaied.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl16, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl16.SuspendLayout()
        CType(Me.TreeID_EradKhazena.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_EradKhazena.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl17, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl17.SuspendLayout()
        CType(Me.TreeID_Mandob.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_Mandob.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl18, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl18.SuspendLayout()
        CType(Me.TreeID_MandobMasrof.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_MandobMasrof.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.XtraTabPage1.SuspendLayout()
        CType(Me.GroupControl38, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl38.SuspendLayout()
        CType(Me.TreeID_OtherDaen.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_OtherDaen.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl32, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl32.SuspendLayout()
        CType(Me.TreeID_CurrencyRebah.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_CurrencyRebah.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl33, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl33.SuspendLayout()
        CType(Me.TreeID_Moratabat.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_Moratabat.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl31, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl31.SuspendLayout()
        CType(Me.TreeID_CurrencyKhasara.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_CurrencyKhasara.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl35, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl35.SuspendLayout()
        CType(Me.TreeID_CardMasrof.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_CardMasrof.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl30, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl30.SuspendLayout()
        CType(Me.TreeID_CardKhazena.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_CardKhazena.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl34, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl34.SuspendLayout()
        CType(Me.TreeID_EradCard.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_EradCard.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl37, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl37.SuspendLayout()
        CType(Me.TreeID_OtherMaden.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_OtherMaden.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl36, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl36.SuspendLayout()
        CType(Me.TreeID_MakhzonLast.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_MakhzonLast.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabPage2.SuspendLayout()
        CType(Me.GroupControl26, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl26.SuspendLayout()
        CType(Me.TreeID_AlKhasmAlMoktasab1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_AlKhasmAlMoktasab1.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl25, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl25.SuspendLayout()
        CType(Me.TreeID_AjezFaiedStore.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_AjezFaiedStore.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl24, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl24.SuspendLayout()
        CType(Me.TreeID_CostSale.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_CostSale.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl23, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl23.SuspendLayout()
        CType(Me.TreeID_Makhzon.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_Makhzon.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabPage3.SuspendLayout()
        CType(Me.GroupControl20, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl20.SuspendLayout()
        CType(Me.TreeID_MawadCost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_MawadCost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl29, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl29.SuspendLayout()
        CType(Me.WahadatAsasAltahmel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeID_AlmoqadaraCost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_AlmoqadaraCost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EntajCostQema.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AsasAltahmel.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl28, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl28.SuspendLayout()
        CType(Me.TreeID_AlmohamalaCost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_AlmohamalaCost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl27, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl27.SuspendLayout()
        CType(Me.TreeID_AlfealyaCost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_AlfealyaCost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl22, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl22.SuspendLayout()
        CType(Me.TreeID_AlamalCost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_AlamalCost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl21, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl21.SuspendLayout()
        CType(Me.TreeID_AltamCost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_AltamCost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl19, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl19.SuspendLayout()
        CType(Me.TreeID_TahtAltashgelCost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_TahtAltashgelCost.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabPage4.SuspendLayout()
        CType(Me.GroupControl43, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl43.SuspendLayout()
        CType(Me.TreeID_HospitalDoctorNisba.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_HospitalDoctorNisba.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl42, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl42.SuspendLayout()
        CType(Me.TreeID_HospitalOutsideEiada.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_HospitalOutsideEiada.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl41, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl41.SuspendLayout()
        CType(Me.TreeID_HospitalEiada.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_HospitalEiada.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl40, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl40.SuspendLayout()
        CType(Me.TreeID_HospitalDoctor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_HospitalDoctor.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl39, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl39.SuspendLayout()
        CType(Me.TreeID_HospitalCompany.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TreeName_HospitalCompany.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupControl1
        '
        Me.GroupControl1.Controls.Add(Me.TreeID_Customer)
        Me.GroupControl1.Controls.Add(Me.TreeName_Customer)
        Me.GroupControl1.Location = New System.Drawing.Point(526, 14)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "حـساب العملاء"
        '
        'TreeID_Customer
        '
        Me.TreeID_Customer.EnterMoveNextControl = True
        Me.TreeID_Customer.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_Customer.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_Customer.Name = "TreeID_Customer"
        Me.TreeID_Customer.Properties.ReadOnly = True
        Me.TreeID_Customer.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_Customer.TabIndex = 30
        Me.TreeID_Customer.TabStop = False
        Me.TreeID_Customer.Tag = "Customer"
        Me.TreeID_Customer.Visible = False
        '
        'TreeName_Customer
        '
        Me.TreeName_Customer.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_Customer.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_Customer.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_Customer.Name = "TreeName_Customer"
        Me.TreeName_Customer.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_Customer.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_Customer.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_Customer.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.TreeName_Customer.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TreeName_Customer.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_Customer.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_Customer.TabIndex = 29
        Me.TreeName_Customer.TabStop = False
        Me.TreeName_Customer.Tag = "Customer"
        '
        'PanelControl1
        '
        Me.PanelControl1.Controls.Add(Me.BtnNew)
        Me.PanelControl1.Controls.Add(Me.BtnDelete)
        Me.PanelControl1.Controls.Add(Me.BtnSave)
        Me.PanelControl1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelControl1.Location = New System.Drawing.Point(0, 632)
        Me.PanelControl1.MaximumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.MinimumSize = New System.Drawing.Size(0, 45)
        Me.PanelControl1.Name = "PanelControl1"
        Me.PanelControl1.Size = New System.Drawing.Size(781, 45)
        Me.PanelControl1.TabIndex = 3
        '
        'BtnNew
        '
        Me.BtnNew.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnNew.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnNew.ImageOptions.SvgImage = CType(resources.GetObject("BtnNew.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnNew.Location = New System.Drawing.Point(626, 2)
        Me.BtnNew.Name = "BtnNew"
        Me.BtnNew.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnNew.Size = New System.Drawing.Size(51, 41)
        Me.BtnNew.TabIndex = 3
        Me.BtnNew.TabStop = False
        Me.BtnNew.ToolTip = "جديد (F1)"
        '
        'BtnDelete
        '
        Me.BtnDelete.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnDelete.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnDelete.ImageOptions.SvgImage = CType(resources.GetObject("BtnDelete.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnDelete.Location = New System.Drawing.Point(677, 2)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnDelete.Size = New System.Drawing.Size(51, 41)
        Me.BtnDelete.TabIndex = 2
        Me.BtnDelete.TabStop = False
        Me.BtnDelete.ToolTip = "حذف (F11)"
        '
        'BtnSave
        '
        Me.BtnSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnSave.Location = New System.Drawing.Point(728, 2)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnSave.Size = New System.Drawing.Size(51, 41)
        Me.BtnSave.TabIndex = 1
        Me.BtnSave.ToolTip = "تخزين (F10)"
        '
        'BtnClassAuto
        '
        Me.BtnClassAuto.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnClassAuto.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnClassAuto.ImageOptions.SvgImage = CType(resources.GetObject("BtnClassAuto.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnClassAuto.Name = "BtnClassAuto"
        Me.BtnClassAuto.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnClassAuto.Size = New System.Drawing.Size(51, 41)
        Me.BtnClassAuto.TabIndex = 5
        Me.BtnClassAuto.TabStop = False
        Me.BtnClassAuto.ToolTip = "توزيع آلي (F5): يحفظ الاقتراح على كل حساب غير يدوي، والحسابات اليدوية لا تُمس"
        Me.BtnClassAuto.Visible = False
        '
        'BtnClassSave
        '
        Me.BtnClassSave.Dock = System.Windows.Forms.DockStyle.Right
        Me.BtnClassSave.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        Me.BtnClassSave.ImageOptions.SvgImage = CType(resources.GetObject("BtnClassSave.ImageOptions.SvgImage"), DevExpress.Utils.Svg.SvgImage)
        Me.BtnClassSave.Name = "BtnClassSave"
        Me.BtnClassSave.PaintStyle = DevExpress.XtraEditors.Controls.PaintStyles.Light
        Me.BtnClassSave.Size = New System.Drawing.Size(51, 41)
        Me.BtnClassSave.TabIndex = 4
        Me.BtnClassSave.ToolTip = "حفظ التصنيف (F10): يحفظ ما غيّرته يدويًا في عمود «التصنيف»"
        Me.BtnClassSave.Visible = False
        Me.PanelControl1.Controls.Add(Me.BtnClassAuto)
        Me.PanelControl1.Controls.Add(Me.BtnClassSave)
        '
        'GroupControl2
        '
        Me.GroupControl2.Controls.Add(Me.TreeID_Supplier)
        Me.GroupControl2.Controls.Add(Me.TreeName_Supplier)
        Me.GroupControl2.Location = New System.Drawing.Point(526, 67)
        Me.GroupControl2.Name = "GroupControl2"
        Me.GroupControl2.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl2.TabIndex = 0
        Me.GroupControl2.Text = "حـساب الـموردين"
        '
        'TreeID_Supplier
        '
        Me.TreeID_Supplier.EnterMoveNextControl = True
        Me.TreeID_Supplier.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_Supplier.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_Supplier.Name = "TreeID_Supplier"
        Me.TreeID_Supplier.Properties.ReadOnly = True
        Me.TreeID_Supplier.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_Supplier.TabIndex = 30
        Me.TreeID_Supplier.TabStop = False
        Me.TreeID_Supplier.Tag = "Supplier"
        Me.TreeID_Supplier.Visible = False
        '
        'TreeName_Supplier
        '
        Me.TreeName_Supplier.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_Supplier.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_Supplier.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_Supplier.Name = "TreeName_Supplier"
        Me.TreeName_Supplier.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_Supplier.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_Supplier.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_Supplier.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.TreeName_Supplier.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TreeName_Supplier.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_Supplier.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_Supplier.TabIndex = 29
        Me.TreeName_Supplier.TabStop = False
        Me.TreeName_Supplier.Tag = "Supplier"
        '
        'GroupControl3
        '
        Me.GroupControl3.Controls.Add(Me.TreeID_Employee)
        Me.GroupControl3.Controls.Add(Me.TreeName_Employee)
        Me.GroupControl3.Location = New System.Drawing.Point(526, 120)
        Me.GroupControl3.Name = "GroupControl3"
        Me.GroupControl3.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl3.TabIndex = 0
        Me.GroupControl3.Text = "حـساب الموظفين"
        '
        'TreeID_Employee
        '
        Me.TreeID_Employee.EnterMoveNextControl = True
        Me.TreeID_Employee.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_Employee.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_Employee.Name = "TreeID_Employee"
        Me.TreeID_Employee.Properties.ReadOnly = True
        Me.TreeID_Employee.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_Employee.TabIndex = 30
        Me.TreeID_Employee.TabStop = False
        Me.TreeID_Employee.Tag = "Employee"
        Me.TreeID_Employee.Visible = False
        '
        'TreeName_Employee
        '
        Me.TreeName_Employee.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_Employee.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_Employee.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_Employee.Name = "TreeName_Employee"
        Me.TreeName_Employee.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_Employee.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_Employee.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_Employee.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.TreeName_Employee.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TreeName_Employee.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_Employee.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_Employee.TabIndex = 29
        Me.TreeName_Employee.TabStop = False
        Me.TreeName_Employee.Tag = "Employee"
        '
        'GroupControl4
        '
        Me.GroupControl4.Controls.Add(Me.TreeID_Masrof)
        Me.GroupControl4.Controls.Add(Me.TreeName_Masrof)
        Me.GroupControl4.Location = New System.Drawing.Point(526, 173)
        Me.GroupControl4.Name = "GroupControl4"
        Me.GroupControl4.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl4.TabIndex = 0
        Me.GroupControl4.Text = "حـساب المصروفات"
        '
        'TreeID_Masrof
        '
        Me.TreeID_Masrof.EnterMoveNextControl = True
        Me.TreeID_Masrof.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_Masrof.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_Masrof.Name = "TreeID_Masrof"
        Me.TreeID_Masrof.Properties.ReadOnly = True
        Me.TreeID_Masrof.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_Masrof.TabIndex = 30
        Me.TreeID_Masrof.TabStop = False
        Me.TreeID_Masrof.Tag = "Masrof"
        Me.TreeID_Masrof.Visible = False
        '
        'TreeName_Masrof
        '
        Me.TreeName_Masrof.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_Masrof.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_Masrof.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_Masrof.Name = "TreeName_Masrof"
        Me.TreeName_Masrof.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_Masrof.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_Masrof.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_Masrof.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.TreeName_Masrof.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TreeName_Masrof.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_Masrof.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_Masrof.TabIndex = 29
        Me.TreeName_Masrof.TabStop = False
        Me.TreeName_Masrof.Tag = "Masrof"
        '
        'GroupControl5
        '
        Me.GroupControl5.Controls.Add(Me.TreeID_Khazena)
        Me.GroupControl5.Controls.Add(Me.TreeName_Khazena)
        Me.GroupControl5.Location = New System.Drawing.Point(526, 226)
        Me.GroupControl5.Name = "GroupControl5"
        Me.GroupControl5.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl5.TabIndex = 0
        Me.GroupControl5.Text = "حـساب النقدية"
        '
        'TreeID_Khazena
        '
        Me.TreeID_Khazena.EnterMoveNextControl = True
        Me.TreeID_Khazena.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_Khazena.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_Khazena.Name = "TreeID_Khazena"
        Me.TreeID_Khazena.Properties.ReadOnly = True
        Me.TreeID_Khazena.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_Khazena.TabIndex = 30
        Me.TreeID_Khazena.TabStop = False
        Me.TreeID_Khazena.Tag = "Khazena"
        Me.TreeID_Khazena.Visible = False
        '
        'TreeName_Khazena
        '
        Me.TreeName_Khazena.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_Khazena.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_Khazena.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_Khazena.Name = "TreeName_Khazena"
        Me.TreeName_Khazena.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_Khazena.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_Khazena.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_Khazena.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.TreeName_Khazena.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TreeName_Khazena.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_Khazena.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_Khazena.TabIndex = 29
        Me.TreeName_Khazena.TabStop = False
        Me.TreeName_Khazena.Tag = "Khazena"
        '
        'GroupControl6
        '
        Me.GroupControl6.Controls.Add(Me.TreeID_Bank)
        Me.GroupControl6.Controls.Add(Me.TreeName_Bank)
        Me.GroupControl6.Location = New System.Drawing.Point(526, 279)
        Me.GroupControl6.Name = "GroupControl6"
        Me.GroupControl6.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl6.TabIndex = 0
        Me.GroupControl6.Text = "حـساب المصـارف"
        '
        'TreeID_Bank
        '
        Me.TreeID_Bank.EnterMoveNextControl = True
        Me.TreeID_Bank.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_Bank.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_Bank.Name = "TreeID_Bank"
        Me.TreeID_Bank.Properties.ReadOnly = True
        Me.TreeID_Bank.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_Bank.TabIndex = 30
        Me.TreeID_Bank.TabStop = False
        Me.TreeID_Bank.Tag = "Bank"
        Me.TreeID_Bank.Visible = False
        '
        'TreeName_Bank
        '
        Me.TreeName_Bank.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_Bank.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_Bank.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_Bank.Name = "TreeName_Bank"
        Me.TreeName_Bank.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_Bank.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_Bank.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_Bank.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.TreeName_Bank.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TreeName_Bank.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_Bank.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_Bank.TabIndex = 29
        Me.TreeName_Bank.TabStop = False
        Me.TreeName_Bank.Tag = "Bank"
        '
        'GroupControl7
        '
        Me.GroupControl7.Controls.Add(Me.TreeID_TotalPay)
        Me.GroupControl7.Controls.Add(Me.TreeName_TotalPay)
        Me.GroupControl7.Location = New System.Drawing.Point(271, 14)
        Me.GroupControl7.Name = "GroupControl7"
        Me.GroupControl7.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl7.TabIndex = 0
        Me.GroupControl7.Text = "حـساب المبيعات"
        '
        'TreeID_TotalPay
        '
        Me.TreeID_TotalPay.EnterMoveNextControl = True
        Me.TreeID_TotalPay.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_TotalPay.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_TotalPay.Name = "TreeID_TotalPay"
        Me.TreeID_TotalPay.Properties.ReadOnly = True
        Me.TreeID_TotalPay.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_TotalPay.TabIndex = 30
        Me.TreeID_TotalPay.TabStop = False
        Me.TreeID_TotalPay.Tag = "TotalPay"
        Me.TreeID_TotalPay.Visible = False
        '
        'TreeName_TotalPay
        '
        Me.TreeName_TotalPay.Dock = System.Windows.Forms.DockStyle.Right
        Me.TreeName_TotalPay.Location = New System.Drawing.Point(3, 22)
        Me.TreeName_TotalPay.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TreeName_TotalPay.Name = "TreeName_TotalPay"
        Me.TreeName_TotalPay.Properties.Appearance.Options.UseTextOptions = True
        Me.TreeName_TotalPay.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.TreeName_TotalPay.Properties.Appearance.TextOptions.VAlignment = DevExpress.Utils.VertAlignment.Center
        Me.TreeName_TotalPay.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo), New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)})
        Me.TreeName_TotalPay.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.TreeName_TotalPay.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.TreeName_TotalPay.Size = New System.Drawing.Size(237, 22)
        Me.TreeName_TotalPay.TabIndex = 29
        Me.TreeName_TotalPay.TabStop = False
        Me.TreeName_TotalPay.Tag = "TotalPay"
        '
        'GroupControl8
        '
        Me.GroupControl8.Controls.Add(Me.TreeID_MardodPay)
        Me.GroupControl8.Controls.Add(Me.TreeName_MardodPay)
        Me.GroupControl8.Location = New System.Drawing.Point(271, 67)
        Me.GroupControl8.Name = "GroupControl8"
        Me.GroupControl8.Size = New System.Drawing.Size(242, 47)
        Me.GroupControl8.TabIndex = 0
        Me.GroupControl8.Text = "حـساب مردودات المبيعات"
        '
        'TreeID_MardodPay
        '
        Me.TreeID_MardodPay.EnterMoveNextControl = True
        Me.TreeID_MardodPay.Location = New System.Drawing.Point(195, 22)
        Me.TreeID_MardodPay.Margin = New System.Windows.Forms.Padding(9, 8, 9, 8)
        Me.TreeID_MardodPay.Name = "TreeID_MardodPay"
        Me.TreeID_MardodPay.Properties.ReadOnly = True
        Me.TreeID_MardodPay.Size = New System.Drawing.Size(45, 22)
        Me.TreeID_MardodPay.TabIndex = 30
        InitializeComponentPart2()
        InitializeComponentPart3()
        InitializeComponentPart4()
    End Sub

End Class
