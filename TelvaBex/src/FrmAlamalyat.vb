' A DevExpress XtraForm whose controls are created by InitializeComponent, which the constructor
' calls before any other code can reach them. Callers can set the public properties to pass in an
' operation number, an entry number and a document type before showing the form. Private fields
' hold a form type number, a sheet name, a DataTable and a date-binding flag. Because each control
' field is declared WithEvents, Handles clauses can bind event handlers to it.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmAlamalyat
    Inherits DevExpress.XtraEditors.XtraForm

    Property Frm_load As Long = 0
    Property SelectedAmalyaNo As Long = 0
    Property SelectedEnterNo As Long = 0
    ''' <summary>
    ''' With no As clause this property is typed Object under Option Strict Off, so it holds a boxed
    ''' Integer 0 until a caller assigns something else.
    ''' </summary>
    Property DocumentType_Sheet = 0
    ''' <summary>
    ''' Every new instance starts with 23, and only code inside this class can change it.
    ''' </summary>
    Private FormType_Number As Long = 23
    Private SelectedSheetName As String = ""

    ' الرسالة التى تظهر عند عدم وجود صلاحيات للمستخظم
    Const NoPermissionMessage As String = "لـيـس لـديـك الـصـلاحـيـات الـلازمـة, للمـزيد مـن الـمـعلـومـات إتـصـل بـمـشـرف الـنـظـام"
    ''' <summary>
    ''' Created along with the instance, so it is never Nothing unless something assigns Nothing to
    ''' it.
    ''' </summary>
    Private MyDt As New DataTable

    ''' <summary>
    ''' Because it is Shared, one value is kept for all instances of the form and outlives any
    ''' single form being closed; it starts at 0.
    ''' </summary>
    Private Shared lastOperationSheetID As Long
    ''' <summary>
    ''' Starts as False on every new instance.
    ''' </summary>
    Private bindingRegisterDates As Boolean

    ''' <summary>
    ''' The control fields stay Nothing until InitializeComponent runs, so any code that uses them
    ''' has to come after this call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form is disposed even if disposing the components
        ' container throws.
        Try
            ' When disposing is False, as on the finalizer path, the managed components are left
            ' alone, and the Nothing check covers a form that never created a container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ClassificationEditor As TelvaBex.VelratoDocumentClassificationEditor
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Body As System.Windows.Forms.Panel
    ''' <summary>
    ''' The tab control holds two pages, TabOperation and TabRegister, which are declared next.
    ''' </summary>
    Friend WithEvents Tabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents TabOperation As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TabRegister As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents EditorsGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Editors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents AdmissionCell As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents EnterNoLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EnterNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnSearchSick As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents SickNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SickName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SickNoLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SickNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents AmalyaNoLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents AmalyaNo As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SheetLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents OperationSheetName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents SaveDateLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents EiadaTypeNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EiadaTypeName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents EiadaNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EiadaName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents ItemNameLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ItemName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents AlqemaLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents btn_add_doc As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSearch As DevExpress.XtraEditors.SimpleButton
End Class
