' Declares the controls of a DevExpress XtraForm as Friend WithEvents fields, followed by a small
' set of private form-level values. Because each control field is WithEvents, any method of the
' class can bind to that control's events with a Handles clause. Most editors have a grid column
' field of the same name with a col prefix, so each editable value has a matching column under
' GridView1. The private fields at the end hold a selected record number, temporary values,
' balance-tracking values and references to two search forms, and all of them start at their type
' defaults.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.XtraEditors.Repository
Imports ZaldaTor

Imports DevExpress.XtraReports.UI
Imports PrivaFen.Sent_Input_Keys
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmGarmetraAmal
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Every field from here down to DeletedDocumentLable is Friend, so any code in the same
    ''' assembly can read or replace these controls. Assigning a new control to a WithEvents field
    ''' detaches Handles-bound handlers from the old control and attaches them to the new one.
    ''' </summary>
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GarmetraAmalID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GarmetraAmalName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents GroupInVisibleField As DevExpress.XtraEditors.GroupControl
    Friend WithEvents Del As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveUser As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveTime As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GarmetraAmalState As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents TextEdit1 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DocumentDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents TreeCostID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeCostName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl27 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents TreeID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TreeName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnPrev As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNext As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSearchFatora As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnArsheef As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GarmetraAmalTasnef As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GarmetraAmalTime As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl9 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GarmetraAmalCost As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl11 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl10 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DefultCurrName1 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents TextEdit2 As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl12 As DevExpress.XtraEditors.LabelControl
    ''' <summary>
    ''' DocumentType is a LabelControl rather than an editor, so the user can see its value but
    ''' cannot type into it, even though the grid has a matching colDocumentType column.
    ''' </summary>
    Friend WithEvents DocumentType As DevExpress.XtraEditors.LabelControl
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GarmetraAmalDateFinish As DevExpress.XtraEditors.DateEdit
    Friend WithEvents GarmetraAmalDateStart As DevExpress.XtraEditors.DateEdit
    Friend WithEvents GarmetraAmalDateClose As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LabelControl14 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReminderDate As DevExpress.XtraEditors.DateEdit
    ''' <summary>
    ''' The reminder moment is held in two separate controls, a DateEdit for the date and this
    ''' TimeEdit for the time of day.
    ''' </summary>
    Friend WithEvents ReminderTime As DevExpress.XtraEditors.TimeEdit
    ''' <summary>
    ''' BarAmalCost comes from DevExpress.XtraBars and is a bar item, not a control, so it belongs
    ''' to a bar manager's items rather than to a Controls collection.
    ''' </summary>
    Friend WithEvents BarAmalCost As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents IDNumber As DevExpress.XtraEditors.TextEdit
    ''' <summary>
    ''' colIDNumber is declared next to its editor IDNumber, away from the other grid columns that
    ''' follow GridView1.
    ''' </summary>
    Friend WithEvents colIDNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GroupControl3 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colGarmetraAmalID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colGarmetraAmalName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentType As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colGarmetraAmalState As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colGarmetraAmalStateName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colGarmetraAmalTypeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocumentDate As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAmarAmalWasf As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colGarmetraAmalNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeCostID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTreeCostName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colGarmetraAmalTime As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colGarmetraAmalCost As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colGarmetraAmalDateStart As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colGarmetraAmalDateFinish As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colGarmetraAmalDateClose As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAmarAmalNote As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEntajLine As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEntajItemName As DevExpress.XtraGrid.Columns.GridColumn
    ''' <summary>
    ''' DeletedDocumentLable is a SimpleButton, not a LabelControl, despite its name.
    ''' </summary>
    Friend WithEvents DeletedDocumentLable As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' SaveStatus and ClassificationEditor are types from the imported ZaldaTor namespace rather
    ''' than DevExpress. The designer can only load them while that reference is present.
    ''' </summary>
    Friend WithEvents SaveStatus As SilaSaveStatusBar
    Friend WithEvents ClassificationEditor As VelratoDocumentClassificationEditor
    ''' <summary>
    ''' ClassificationHeader is a plain Windows Forms Panel. It is the only field here declared from
    ''' System.Windows.Forms, not from DevExpress or ZaldaTor.
    ''' </summary>
    Friend WithEvents ClassificationHeader As System.Windows.Forms.Panel

#Region "Global"
    ''' <summary>
    ''' Class-level Dim declares Private fields. _workOrderBalanceVersion starts at 0 and
    ''' _workOrderBalanceAttached starts at False, while _workOrderBranchBalance starts at its
    ''' type's default, so any read before assignment sees these values.
    ''' </summary>
    Dim _workOrderBranchBalance As SilaScopedAccountBalanceResult
    Dim _workOrderBalanceVersion As Long
    Dim _workOrderBalanceAttached As Boolean

    ''' <summary>
    ''' These three Long fields start at 0, so a stored 0 cannot be told apart from a value that was
    ''' never set.
    ''' </summary>
    Dim _SelectedGarmetraAmal As Long
    Dim _TempFatoraID As Long
    Dim _TempFatoraType As Long
    ''' <summary>
    ''' A single As clause covers both names here, so _TempGarmetraAmalWasf and _TempGarmetraAmalName are both
    ''' String and both start as Nothing, not as an empty string.
    ''' </summary>
    Dim _TempGarmetraAmalWasf, _TempGarmetraAmalName As String
    ''' <summary>
    ''' _TempTreeID starts at 0 and _TempTreeName starts as Nothing, so code that reads the name
    ''' must allow for Nothing until it is assigned.
    ''' </summary>
    Dim _TempTreeID As Long
    Dim _TempTreeName As String



    ''' <summary>
    ''' Both fields hold form instances and start as Nothing. A form assigned here stays referenced
    ''' by this form until the field is cleared or reassigned.
    ''' </summary>
    Dim TempFrmSearchTree As FrmSearchTree
    Dim TempFrmSearchItem As FrmSearchItem


#End Region


End Class
