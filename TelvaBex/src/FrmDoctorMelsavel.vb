' Declares the designer-built half of a DevExpress form that holds a collapsible report filter
' drawer, plus a few shared fields for the form's logic. The drawer is a panel with a header row
' for a title and a pin toggle. Below it, a scrollable viewport hosts a layout control whose root
' group nests primary and advanced filter groups, section labels and one item per filter editor.
' The constructor runs the designer setup, and Dispose releases the component container before the
' base form.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmDoctorMelsavel
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Being WithEvents, any Handles clauses on these fields attach when the field is assigned.
    ''' </summary>
    Friend WithEvents ReportFilterDrawer As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportDrawerHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportDrawerHeaderLayout As TableLayoutPanel
    Friend WithEvents ReportDrawerTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnPinReportFilters As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ReportDrawerViewport As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents ReportDrawerLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportDrawerRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportPrimaryFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportAdvancedFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportDrawerSpace As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents ReportSectionTransaction As DevExpress.XtraLayout.SimpleLabelItem
    Friend WithEvents ReportSectionContext As DevExpress.XtraLayout.SimpleLabelItem
    Friend WithEvents ReportSectionView As DevExpress.XtraLayout.SimpleLabelItem
    Friend WithEvents ReportLayoutFromDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutToDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutCmbAlfatra As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutEiadaTypeName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutEiadaName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutDocName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutCmbPayMethod As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutch_private As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutch_company As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutTreeCostName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutCh_show_sum As DevExpress.XtraLayout.LayoutControlItem

    ''' <summary>
    ''' Both default to 0, and callers may set them before showing the form.
    ''' </summary>
    Property Frm_load As Long = 0
    Property Itmid As Long = 0
    ''' <summary>
    ''' Created with the instance, so MyDt is never Nothing unless reassigned.
    ''' </summary>
    Dim MyDt As New DataTable

    Private Const ColumnLayoutVersion As String = "S-C1488"
    ''' <summary>
    ''' These stay Nothing until assigned elsewhere in the class.
    ''' </summary>
    Private _columnPlan As VelratoReportColumnPlan
    Private _shell As SilaReportShellBinder

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' DebuggerNonUserCode makes the debugger step over this method.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components may be Nothing, and when disposing is False (finalizer path) managed objects
        ' are left alone.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs on both paths so the base form always frees its own resources.
        MyBase.Dispose(disposing)
    End Sub
End Class
