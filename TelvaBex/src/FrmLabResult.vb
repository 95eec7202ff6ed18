' A lab-results form built on a DevExpress XtraForm: it declares the grids, columns, editors,
' buttons and panels that the designer code creates, along with the private state the form's logic
' shares. The constructor resets four values before building the controls, and Dispose releases
' the designer's component container before handing off to the base form.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmLabResult
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets other code attach handlers to these controls with Handles clauses.
    ''' </summary>
    Friend WithEvents ch_show_wait_list As DevExpress.XtraEditors.ToggleSwitch
    Friend WithEvents GroupControl2 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents btn_scan As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents GridControl2 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView2 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents G_I As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEiadaTypeNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEiadaTypeName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEiadaNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colEiadaName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colDocNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLabNormalValue As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLabMahlolNo As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colLabMahlolName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents G_TxtEdit_nam As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents G_TxtEdit_cost_nam As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents colLabResult As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents visit_don As DevExpress.XtraEditors.LabelControl
    Friend WithEvents G_IDNumber As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colItemAltasnef As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SidePanel1 As DevExpress.XtraEditors.SidePanel
    Friend WithEvents btn_search_waiting_lab As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents colSaveDate As DevExpress.XtraGrid.Columns.GridColumn

    Private serviceLabEnabled As Boolean
    Private serviceLabContext As MedicalServiceContext
    Private serviceLabConnection As String
    Private serviceLabDirty As Boolean
    Private bindingServiceLab As Boolean
    Private serviceResultSavedValue As Boolean
    Private serviceLabReadOnly As Boolean
    ''' <summary>
    ''' Starts False.
    ''' </summary>
    Private Skip_Event As Boolean = False
    ''' <summary>
    ''' Both tables are created with the form, so they are never Nothing, even before any data is
    ''' loaded.
    ''' </summary>
    Private WaitdDt As New DataTable
    Private LabDt As New DataTable
    ''' <summary>
    ''' Typed As Object, so this holds a boxed Integer zero until something else is assigned.
    ''' </summary>
    Private EiadaTypeNo As Object = 0

    ''' <summary>
    ''' The values are reset before InitializeComponent runs, so any event raised while the controls
    ''' are being built already sees them at zero or False.
    ''' </summary>
    Public Sub New()
        Frm_load = 0
        SelectedSickNo = 0
        SelectedFatoraID = 0
        LegacyArchiveReadOnly = False
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' AndAlso skips the call when the designer added no components, which avoids a null
        ' reference.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base Dispose runs whether or not disposing is True.
        MyBase.Dispose(disposing)
    End Sub

End Class
