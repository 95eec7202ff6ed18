' Declares the designer half of a DevExpress XtraForm: its text editors, labels and buttons, a
' save-status bar, and the private state the rest of the class works with. The constructor builds
' the controls through InitializeComponent, and Dispose releases the designer's component
' container before the base form cleans up. The public properties with initial values can be set
' from outside the class.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Mask
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraSplashScreen
Imports Newtonsoft.Json
Imports ZaldaTor.Core.Localization

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmEsalHajez
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components stays Nothing until the designer adds something to it, so the check avoids a
        ' null call, and finalizer-driven calls (disposing False) leave managed objects alone.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base form is disposed last and on every call, whatever disposing is.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets any method in the class attach to these controls' events with a Handles
    ''' clause.
    ''' </summary>
    Friend WithEvents ProjectID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents ProjectItemID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl19 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeMobile1 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents lbl_mobile As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeNote As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl23 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReturnEsalDocumentLable As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TreeID_DriverNisba As DevExpress.XtraEditors.LabelControl
    Friend WithEvents WelvezoNaqlListPrice As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BtnEsalSarfWelvezoDriver As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnReportDesigner As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents EsalSarfWelvezoDriver As DevExpress.XtraEditors.LabelControl
    Friend WithEvents EsalSarfTypeWelvezoDriver As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveStatus As SilaSaveStatusBar

    Private _referenceRefused As Boolean

    Dim SkipSetNisba = False

    ''' <summary>
    ''' Public settings start at the values shown here, so code that reads them gets these defaults
    ''' unless a caller assigns others.
    ''' </summary>
    Public Property FormType_Number = 0

    Public Property DocumentType_Sheet = 0

    Public Property TblEsalNo = ""

    Public Property TempItemID = 0

    Public Property IsEsalSaved = False

    Dim SelectedSheetName = ""
    Dim _sheetBranchId As Long = 0
    Dim SelectedTblEsalNo = ""

    Dim SkipSetCurrSarf = False

    Dim Sheet_EsalHajezTreeCostID As Long
    Dim Sheet_EsalHajezTreeCostID_da As Long
    Dim Sheet_EsalHajezTreeID_ma As Long
    Dim Sheet_EsalHajezTreeID_da As Long
    Dim Sheet_EsalHajezTreeID_ma2 As Long
    Dim Sheet_EsalHajezTreeID_da2 As Long
    Dim Sheet_TreeID_NaqabaNisba As Long
    Dim Sheet_TreeID_BaladyNisba As Long
    Dim Sheet_TreeID_DriverNisba As Long
    Dim Sheet_EsalHajezPrintCopy As Long
    Dim Sheet_WelvezoHajezType As Long

    ''' <summary>
    ''' Both search forms are created with each FrmEsalHajez instance and live as long as it does,
    ''' one per account side.
    ''' </summary>
    Dim TempFrmSearchTree_da As New FrmSearchTree
    Dim TempFrmSearchTree_ma As New FrmSearchTree

    ''' <summary>
    ''' Public field, so a caller can change the 0.08 default directly.
    ''' </summary>
    Public NaqabaNaqelNisba = 0.08

    Dim _classificationAttached As Boolean
    Private _fastSaveGate As SilaFastSaveGate
    Private _fastSaveFallbackReason As String
    Private _fastSaveStatusOperation As SilaSaveStatusOperation
    Private _printAfterFastSave As Boolean

    Private _pendingPartyDa As PendingPartySide

    ''' <summary>
    ''' InitializeComponent must run first so the declared controls exist before anything uses them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
