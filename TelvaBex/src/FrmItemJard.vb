' Declares the controls and working state of a DevExpress form that holds date, store, cost,
' classification and item-grid editors. Its public properties let the caller set a form type, a
' sheet document type, a table number and the selected record and item IDs before the form is
' shown. The constructor builds the control tree through InitializeComponent. Dispose then
' releases the designer component container before the base form tears down its controls.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmItemJard
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods with Handles clauses bind to these controls' events, and assigning a
    ''' new control to a field moves those handlers to it.
    ''' </summary>
    Friend WithEvents DocumentDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelControl12 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SidePanelFill As DevExpress.XtraEditors.SidePanel
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents FatoraID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl13 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SearchedItemID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl14 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupSlahiaDate As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LabelControl15 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SlahiaDate As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents colSlahiaDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BtnSearchSlahiaDate As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StoreID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl16 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents StoreName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents BtnArsheef As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TreeCostID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeCostName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl27 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LblTitel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ClassificationEditor As VelratoDocumentClassificationEditor
    Friend WithEvents StoreMelsavelHajez As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl17 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DocumentID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents QaidNote As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GarmetraAmalState As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl37 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GarmetraAmalID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents GarmetraAmalName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents QaidID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents GarmetraAmalHarakaType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl56 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents colDelete As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents BtnImageEditDelete As DevExpress.XtraEditors.Repository.RepositoryItemImageEdit
    Friend WithEvents colQaidID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents KmiaJard As DevExpress.XtraEditors.LabelControl
    Friend WithEvents colKmiaJard As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FatoraGridNote As DevExpress.XtraEditors.MemoEdit
    Friend WithEvents ShiftID As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveStatus As SilaSaveStatusBar

    Dim _referenceRefused As Boolean
    Public Property FormType_Number = 0 'A9sam Al Fwatier   1 =>> Saraf -  13 =>>> Jard Kmia -  14 =>> Slahia_Takalif
    Public Property DocumentType_Sheet = 0 '30 =>>>> Jard Item With Kmia -  9 =>> Slahia
    Public Property TblFatoraNo = ""
    ''' <summary>
    ''' These Long IDs start at 0 until a caller assigns them.
    ''' </summary>
    Public Property SelectedFatoraID As Long = 0
    Public Property SelectedItemID As Long = 0

    ''' <summary>
    ''' Class-level Dim without As is not type-inferred, so these three fields are Object and start
    ''' as a String and two Booleans.
    ''' </summary>
    Dim SelectedSheetName = ""
    Dim IsSlahiaForm = False
    Dim CurrentItemHasSlahia = False

    ''' <summary>
    ''' These sheet settings have no initializer and stay 0 until assigned.
    ''' </summary>
    Dim Sheet_StopFatoraQaid As Long
    Dim Sheet_TreeID_AjezFaiedStore As Long
    Dim Sheet_FatoraStoreID As Long
    Dim Sheet_FatoraTreeCostID As Long
    Dim Sheet_AllowFatoraItemGroupSheet As Long
    ''' <summary>
    ''' Both summary items are Nothing until code assigns them.
    ''' </summary>
    Dim SumAjezValueItem As DevExpress.XtraGrid.GridColumnSummaryItem
    Dim SumZyadaValueItem As DevExpress.XtraGrid.GridColumnSummaryItem
    ''' <summary>
    ''' The field initializer runs when each FrmItemJard is constructed, before InitializeComponent,
    ''' so a search form instance exists from the start.
    ''' </summary>
    Dim TempFrmSearchItem As New FrmSearchItem

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container is touched only on an explicit Dispose (disposing True), and it can be
        ' Nothing when the designer created no components needing it.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs in every case so the form's controls and window handle are released.
        MyBase.Dispose(disposing)
    End Sub

End Class
