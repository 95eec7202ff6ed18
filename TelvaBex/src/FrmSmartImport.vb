' Part of a DevExpress XtraForm that declares eight bar button items, the BarManager and the four
' dock controls that go with it, along with the form's private state. That state holds an import
' engine, three delegates, the last load plan, a sheet list, six Boolean flags, a cancellation
' token source, a Windows Forms timer and two string constants. Dispose releases the component
' container and then hands off to the base form.
Imports DevExpress.Export.Xl
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraTreeList

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmSmartImport
    Inherits DevExpress.XtraEditors.XtraForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed components are released only when disposing is True, meaning an explicit Dispose
        ' call rather than finalization. The Nothing check skips the call when no container was
        ' ever assigned.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base XtraForm dispose runs on both paths and only after the container has been
        ' released.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents MnuPasteCells As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MnuPasteRows As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MnuFillDown As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MnuClearCells As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MnuDeleteRows As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MnuUndo As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MnuRedo As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MnuApplySuggestion As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BarManager1 As DevExpress.XtraBars.BarManager
    Friend WithEvents barDockControlTop As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlBottom As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlLeft As DevExpress.XtraBars.BarDockControl
    Friend WithEvents barDockControlRight As DevExpress.XtraBars.BarDockControl

    Private Const ColumnPrefix As String = "Imp_"

    Private _engine As SilaImportEngine
    Private _prepareDocumentImport As Func(Of FrmSmartImport, Boolean)
    Private _exportDocument As Action(Of Form)
    Private _importCompleted As Action

    Private _preparingDocumentImport As Boolean

    Private _lastPlan As SilaImportLoadPlan
    Private _sheets As List(Of SilaImportSheet)
    Private _loadingSheets As Boolean
    Private _busy As Boolean
    Private _saveCancellation As System.Threading.CancellationTokenSource
    Private _applyingGroups As Boolean
    Private _showEmptyColumns As Boolean
    Private _applyingEmptyColumns As Boolean

    Private Const OptionScreenKey As String = "FrmSmartImport"

    Private _revalidateTimer As System.Windows.Forms.Timer
    Private Const RevalidateRowLimit As Integer = 5000

End Class
