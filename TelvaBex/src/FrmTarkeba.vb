' Declares part of a DevExpress form class: labels, buttons, a grid column and a status bar held
' as WithEvents fields, private state fields, and a constructor that calls InitializeComponent.
Imports DevExpress.XtraEditors

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmTarkeba
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Each WithEvents field stays Nothing until a control is assigned; Handles-bound event
    ''' handlers attach only on that assignment.
    ''' </summary>
    Friend WithEvents SaveUser As DevExpress.XtraEditors.LabelControl
    Friend WithEvents SaveDate As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnArsheef As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnTemplateExpenseLines As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCopyTemplate As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrintTemplate As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents colUnitID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SaveStatus As SilaSaveStatusBar

    Public Property Frm_load As Long = 0
    ''' <summary>
    ''' Every form instance gets its own empty DataTable, with no columns or rows at construction.
    ''' </summary>
    Private GridDt_1 As New DataTable
    Private TempDufultUnity As String
    Private _lookupOpening As Boolean
    Private _enterTransitionPending As Boolean
    Private _recalculatingTarkeba As Boolean
    Private _activeQuantityEditor As BaseEdit
    Private _templateExpenseButton As SimpleButton

    ''' <summary>
    ''' InitializeComponent runs first here, so the control fields are populated before any caller
    ''' uses them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
