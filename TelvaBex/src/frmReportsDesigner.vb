' Declares a form that hosts a DevExpress end-user report designer, with toolbars, zoom and font
' editors, docked designer panels and a custom field guide panel. Beyond its controls, it holds
' state for one report being edited and callbacks for saving and validating. It also holds a
' byte-array cache keyed by string that every instance shares under one lock object.
Imports System.Collections.Generic

Imports DevExpress.XtraEditors
Imports DevExpress.XtraBars
Imports DevExpress.XtraReports.UI


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmReportsDesigner
    Inherits XtraForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' These fields are declared WithEvents, so handlers in the partial class can bind to them with
    ''' Handles clauses. Assigning a new object to one of these fields moves those bindings to the
    ''' new object.
    ''' </summary>
    Friend WithEvents msiWindows As DevExpress.XtraBars.BarMdiChildrenListItem
    Friend WithEvents DesignBar2 As DevExpress.XtraReports.UserDesigner.DesignBar
    Friend WithEvents DesignBar3 As DevExpress.XtraReports.UserDesigner.DesignBar
    Friend WithEvents beiFontName As DevExpress.XtraBars.BarEditItem
    Friend WithEvents RecentlyUsedItemsComboBox1 As DevExpress.XtraReports.UserDesigner.RecentlyUsedItemsComboBox
    Friend WithEvents beiFontSize As DevExpress.XtraBars.BarEditItem
    Friend WithEvents DesignRepositoryItemComboBox1 As DevExpress.XtraReports.UserDesigner.DesignRepositoryItemComboBox
    Friend WithEvents DesignBar4 As DevExpress.XtraReports.UserDesigner.DesignBar
    Friend WithEvents DesignBar5 As DevExpress.XtraReports.UserDesigner.DesignBar
    Friend WithEvents bsiHint As DevExpress.XtraBars.BarStaticItem
    Friend WithEvents Bar1 As DevExpress.XtraBars.Bar
    Friend WithEvents bbiZoomOut As DevExpress.XtraReports.UserDesigner.CommandBarItem
    Friend WithEvents bbiZoom As DevExpress.XtraReports.UserDesigner.XRZoomBarEditItem
    Friend WithEvents DesignRepositoryItemComboBox2 As DevExpress.XtraReports.UserDesigner.DesignRepositoryItemComboBox
    Friend WithEvents bbiZoomIn As DevExpress.XtraReports.UserDesigner.CommandBarItem
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl
    Friend WithEvents XrDesignDockManager1 As DevExpress.XtraReports.UserDesigner.XRDesignDockManager
    Friend WithEvents panelContainer4 As DevExpress.XtraBars.Docking.DockPanel
    Friend WithEvents GroupAndSortDockPanel1 As DevExpress.XtraReports.UserDesigner.GroupAndSortDockPanel
    Friend WithEvents GroupAndSortDockPanel1_Container As DevExpress.XtraReports.UserDesigner.DesignControlContainer
    Friend WithEvents ErrorListDockPanel1 As DevExpress.XtraReports.UserDesigner.ErrorListDockPanel
    Friend WithEvents ErrorListDockPanel1_Container As DevExpress.XtraReports.UserDesigner.DesignControlContainer
    Friend WithEvents panelContainer1 As DevExpress.XtraBars.Docking.DockPanel
    Friend WithEvents panelContainer2 As DevExpress.XtraBars.Docking.DockPanel
    Friend WithEvents ReportExplorerDockPanel1 As DevExpress.XtraReports.UserDesigner.ReportExplorerDockPanel
    Friend WithEvents ReportExplorerDockPanel1_Container As DevExpress.XtraReports.UserDesigner.DesignControlContainer
    Friend WithEvents FieldListDockPanel1 As DevExpress.XtraReports.UserDesigner.FieldListDockPanel
    Friend WithEvents FieldListDockPanel1_Container As DevExpress.XtraReports.UserDesigner.DesignControlContainer
    Friend WithEvents panelContainer3 As DevExpress.XtraBars.Docking.DockPanel
    Friend WithEvents PropertyGridDockPanel1 As DevExpress.XtraReports.UserDesigner.PropertyGridDockPanel
    Friend WithEvents PropertyGridDockPanel1_Container As DevExpress.XtraReports.UserDesigner.DesignControlContainer
    Friend WithEvents ReportGalleryDockPanel1 As DevExpress.XtraReports.UserDesigner.ReportGalleryDockPanel
    Friend WithEvents ReportGalleryDockPanel1_Container As DevExpress.XtraReports.UserDesigner.DesignControlContainer
    Friend WithEvents BarSaveReport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarDeleteReport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BaCopyReport As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarButtonItem2 As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents SavaAsXML As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ImportFromXML As DevExpress.XtraBars.BarButtonItem
    ''' <summary>
    ''' The field guide is built differently from the library designer panels: it is a plain
    ''' DockPanel whose ControlContainer holds the UcReportFieldGuide user control.
    ''' </summary>
    Friend WithEvents FieldGuideDockPanel As DevExpress.XtraBars.Docking.DockPanel
    Friend WithEvents FieldGuideDockPanel_Container As DevExpress.XtraBars.Docking.ControlContainer
    Friend WithEvents FieldGuide As UcReportFieldGuide
    Friend WithEvents BarFieldGuide As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarFieldGuideScreen As DevExpress.XtraBars.BarButtonItem

    ''' <summary>
    ''' These fields hold state for the report being edited. They are Nothing or 0 until code
    ''' outside this declaration sets them.
    ''' </summary>
    Private _Rpt As XtraReport
    Private _RptName As String
    Private _DocumentType As Integer
    Private _UserName As String
    Private _StudioPreviewSource As DataTable
    ''' <summary>
    ''' The save callback receives the XtraReport, and the validate callback takes no arguments.
    ''' Invoking either one while it is still Nothing throws NullReferenceException.
    ''' </summary>
    Private _StudioSaveHandler As Action(Of XtraReport)
    Private _StudioValidateHandler As Action
    Private _closingByCode As Boolean = False
    Private _designTable As DataTable
    ''' <summary>
    ''' Because it is Shared, one lock object serves all form instances. Dictionary is not safe for
    ''' concurrent writes, so access to LayoutCache needs SyncLock on this object.
    ''' </summary>
    Private Shared ReadOnly LayoutCacheLock As New Object()
    ''' <summary>
    ''' Entries outlive any single form and are visible to every later instance. Add throws on a
    ''' duplicate key, while the indexer overwrites the existing entry.
    ''' </summary>
    Private Shared ReadOnly LayoutCache As New Dictionary(Of String, Byte())()

    ''' <summary>
    ''' InitializeComponent creates the WithEvents controls, so code that uses them must run after
    ''' this call.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' When disposing is False, which is the finalizer path, managed components are left alone.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' This line is reached on both paths, so the base form always releases its own resources.
        MyBase.Dispose(disposing)
    End Sub

End Class
