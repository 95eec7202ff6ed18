' Declares part of a dashboard user control: the events it exposes to its host, fixed sizing
' constants, and private state fields. Dispose releases the designer's component container before
' handing off to the base control's disposal.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports DevExpress.Utils
Imports DevExpress.Utils.Drawing
Imports DevExpress.Utils.Layout
Imports DevExpress.XtraBars.Controls
Imports DevExpress.XtraCharts
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class UcWorkspaceTransactionDashboard
    Inherits DevExpress.XtraEditors.XtraUserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container is released only on an explicit Dispose call, not during finalization, and
        ' only if the designer created one.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base control is disposed on every path, whether or not a component container exists.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public Event ReloadRequested As ReloadRequestedEventHandler
    Public Event MovementReloadRequested As MovementReloadRequestedEventHandler
    Public Event PageRequested As PageRequestedEventHandler
    Public Event MovementRequested As MovementRequestedEventHandler
    Public Event DrilldownChanged As DrilldownChangedEventHandler
    Public Event AnalysisDimensionChanged As AnalysisDimensionChangedEventHandler

    Private Const DefaultPageSize As Integer = 100
    Private Const NarrowAnalyticsWidth As Integer = 1050
    Private Const WideAnalyticsHeight As Integer = 248
    Private Const StackedAnalyticsHeight As Integer = 470

    ''' <summary>
    ''' Starts as False, like every Boolean field here, until code sets it.
    ''' </summary>
    Private _initialized As Boolean
    ' The filter bar may receive preset/reset events while the user is editing.
    ' Keep that draft separate from the range committed to analytics.
    Private _committedDateRangeSelection As VelratoWorkspaceDateRangeSelection
    Private _analyticsStacked As Boolean
    ''' <summary>
    ''' ReadOnly allows assignment only in the declaration or a constructor, so this reference
    ''' cannot be replaced afterwards.
    ''' </summary>
    Private ReadOnly _firstLoad As SilaWorkspaceFirstLoadPlaceholder
    Private _hasBoundAnalyticsContent As Boolean
End Class
