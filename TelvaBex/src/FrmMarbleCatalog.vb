' Declares the designer side of a catalog form with three DevExpress grid areas (services, rates,
' copy), each with its own columns and in-cell repository editors, plus a row of command buttons
' and a status label. Two sets of integer constants hold a status code and the grid area an
' operation started from, next to Boolean flags and a DataView field kept for the rest of the
' partial class. Outside code is notified through the public CatalogUpdated event.
Imports System.Threading
Imports System.Threading.Tasks
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraGrid.Views.Grid

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmMarbleCatalog
    Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' Win32 GetFocus returns the handle of the window with keyboard focus only when that window
    ''' belongs to the calling thread's message queue, and IntPtr.Zero otherwise, so it is only
    ''' meaningful on the UI thread.
    ''' </summary>
    Private Declare Function GetFocus Lib "user32.dll" () As IntPtr

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' On the finalizer path (disposing False) managed objects must not be touched, and
        ' components stays Nothing when the designer created no container-owned components, so
        ' both conditions are needed.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs on every call, whatever the branch above did, so the form's handle and child
        ' controls are still released.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses in any part of this partial class attach to these controls'
    ''' events. Reassigning a field moves those handlers to the new instance.
    ''' </summary>
    Friend WithEvents UnitIcons As DevExpress.Utils.SvgImageCollection
    Friend WithEvents HeaderLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DescriptionLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents CatalogSplit As DevExpress.XtraEditors.SplitContainerControl
    Friend WithEvents GroupServices As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GridControlServices As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewServices As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colServiceID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colServiceName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSalesUnit As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colSellingPrice As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCategory As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colServiceEnabled As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colAddedAt As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ServiceNameRepository As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents ServiceNameTextRepository As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents UnitRepository As DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox
    Friend WithEvents PriceRepository As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents CategoryRepository As DevExpress.XtraEditors.Repository.RepositoryItemComboBox
    Friend WithEvents ServiceEnabledRepository As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents GroupRates As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GridControlRates As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewRates As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colRateServiceID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colTechnicianName As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colRateText As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colWageUnit As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colRateEnabled As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TechnicianLookup As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents TechnicianReadOnlyLookup As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents RateTextRepository As DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
    Friend WithEvents WageUnitRepository As DevExpress.XtraEditors.Repository.RepositoryItemImageComboBox
    Friend WithEvents RateEnabledRepository As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents GroupCopy As DevExpress.XtraEditors.GroupControl
    Friend WithEvents GridControlCopy As DevExpress.XtraGrid.GridControl
    Friend WithEvents GridViewCopy As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents colCopyServiceID As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCopyService As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents colCopyCount As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents CopyButtons As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnCopyDo As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCopyCancel As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents StatusLabel As DevExpress.XtraEditors.LabelControl
    Friend WithEvents Commands As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents BtnSave As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNewService As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnNewRate As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnDelete As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnCopyRates As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnRefresh As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents BtnClose As DevExpress.XtraEditors.SimpleButton

#Region "شاشة دليل المشميع"

    ''' <summary>
    ''' Status codes 0, 1 and 2 are distinct plain integers, so a comparison against one constant
    ''' never matches another state.
    ''' </summary>
    Private Const StateClean As Integer = 0
    Private Const StatePending As Integer = 1
    Private Const StateFailed As Integer = 2

    ' من أين كانت بداية العملية
    Private Const SideNone As Integer = 0
    ''' <summary>
    ''' Value 0 belongs to SideNone, so each real area (1 for services, 2 for rates, 3 for copy) is
    ''' nonzero and a zero value means no area is set.
    ''' </summary>
    Private Const SideServices As Integer = 1
    Private Const SideRates As Integer = 2
    Private Const SideCopy As Integer = 3

    ''' <summary>
    ''' Every Boolean field here starts False, because Visual Basic zero-initialises fields, and
    ''' stays False until code sets it.
    ''' </summary>
    Private _allowWages As Boolean
    Private _binding As Boolean
    Private _lookupOpen As Boolean
    ''' <summary>
    ''' Holds Nothing until assigned, so any member that reads it before assignment has to allow for
    ''' Nothing.
    ''' </summary>
    Private _ratesView As DataView
    Private _pumping As Boolean
    Private _closeRequested As Boolean
    Private _closing As Boolean
    Private _changed As Boolean
    Private _priceWritten As Boolean
    Private _pendingPriceEdited As Boolean
    Private _pendingCategoryEdited As Boolean
    Private _initialServiceApplied As Boolean

    ' التكاملات

#Region "واجهة الاستعمال"

#End Region


    ''' <summary>
    ''' RaiseEvent on this event does nothing when no handler is attached, so listeners must
    ''' subscribe through AddHandler or a WithEvents field before the event is raised.
    ''' </summary>
    Public Event CatalogUpdated As EventHandler

#End Region

End Class
