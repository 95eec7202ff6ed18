' Declares the designer half of a DevExpress form: the fields for a filter area (date range, user,
' status and branch editors), a results grid, a collapsible filter drawer built from layout
' controls, and a bar-based command menu, plus a fixed list of default column field names and
' disposal of designer-owned components. Option Strict Off lets this partial class use late
' binding and implicit narrowing conversions anywhere in the class.
Option Strict Off

Imports System.Data.SqlClient
Imports System.Text.Json
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors
Imports DevExpress.XtraCharts
Imports DevExpress.XtraEditors.TableLayout
Imports DevExpress.XtraGrid.Menu
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraPrinting
Imports ZaldaTor.Core

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmShiftArchive
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declaring a field WithEvents means any handler in this class that names it with Handles is
    ''' detached from the old control and attached to the new one whenever the field is reassigned,
    ''' so replacing a control instance keeps its events wired.
    ''' </summary>
    Friend WithEvents TopGroup As DevExpress.XtraEditors.GroupControl
    Friend WithEvents LblFrom As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FromDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LblTo As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ToDate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents LblUser As DevExpress.XtraEditors.LabelControl
    Friend WithEvents UserName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LblStatus As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ShiftStatus As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelBranch As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BranchName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents BranchID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents BottomPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents BtnCloseShift As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnUnlock As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnAnalysis As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnPrint As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnSearch As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNew As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' The grid control is the container and GridView1 is the view that shows rows inside it, so
    ''' column, filter and row settings belong on the view rather than the control.
    ''' </summary>
    Friend WithEvents GridControl1 As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridView1 As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents PanelTop As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportFilterLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportFilterRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportQuickFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportLayoutFilterButton As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportAdvancedSummary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents ReportLayoutSummary As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents BtnReportFilters As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents ReportResultsHost As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportFilterDrawer As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportDrawerHeader As DevExpress.XtraEditors.PanelControl
    Friend WithEvents ReportDrawerHeaderLayout As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ReportDrawerTitle As DevExpress.XtraEditors.LabelControl
    Friend WithEvents BtnPinReportFilters As DevExpress.XtraEditors.CheckButton
    Friend WithEvents ReportDrawerViewport As DevExpress.XtraEditors.XtraScrollableControl
    Friend WithEvents ReportDrawerLayout As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ReportDrawerRoot As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportPrimaryFilters As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents ReportDrawerSpace As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents ReportLayoutFromDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutToDate As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutShiftStatus As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutUserName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ReportLayoutBranchName As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents BtnReportMore As DevExpress.XtraEditors.SimpleButton
    ''' <summary>
    ''' DevExpress popup menus and bar button items must be registered with a BarManager to be shown
    ''' and to raise their click events, which is why the manager is declared next to the menu and
    ''' its two items.
    ''' </summary>
    Friend WithEvents ReportCommandsManager As DevExpress.XtraBars.BarManager
    Friend WithEvents ReportCommandsMenu As DevExpress.XtraBars.PopupMenu
    Friend WithEvents ReportActionBtnCloseShift As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ReportActionBtnUnlock As DevExpress.XtraBars.BarButtonItem

    Private _shell As SilaReportShellBinder
    Private Const ColumnLayoutVersion As String = "S-C1488"
    Private Const ArchiveChooserOrderStart As Integer = 100
    Private _columnPlan As VelratoReportColumnPlan

    ''' <summary>
    ''' Shared ReadOnly only stops the array reference from being replaced: all instances of the
    ''' form share this one array, and its elements can still be overwritten, which would change the
    ''' defaults for every open form.
    ''' </summary>
    Private Shared ReadOnly ArchiveDefaultFields() As String = {
        "ShiftNo", "UserName", "ShiftStatusName", "OpenDateTime", "CloseDateTime",
        "CashBookBalance", "CashActualBeforeSettlement", "CashDifference",
        "CardKhazenaName", "BranchName", "CloseNote"
    }

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components stays Nothing when the designer created no container-owned components, so it
        ' is checked first, and it is only touched when disposing is True, because on the
        ' finalizer path managed objects may already have been collected.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base form's Dispose always runs, whatever the value of disposing, so that the form's
        ' own handle and its child controls are released.
        MyBase.Dispose(disposing)
    End Sub

End Class
