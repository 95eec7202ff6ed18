' Designer-side part of a DevExpress XtraForm: it declares the private state the rest of the class
' works with, builds the controls through InitializeComponent, and frees the component container
' before the base form cleans up.
Imports DevExpress.Utils.Svg

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmOrderTracking
    Inherits DevExpress.XtraEditors.XtraForm

    'Required by the Windows Form Designer

    Private _loading As Boolean
    Private _version As Integer
    Private _showValues As Boolean
    ''' <summary>
    ''' Nullable, so it has a third state, Nothing, until first assigned.
    ''' </summary>
    Private _gallalorLinesShown As Boolean?
    Private _detailsExpanded As Boolean
    Private _currentTemplateName As String = "الإفتراضي"
    Private _linesByOrder As Dictionary(Of String, DataTable)
    Private _loadingLines As DataTable
    Private _linkedByOrder As New Dictionary(Of String, List(Of SilaLinkedDocument))
    Private _workOrderByOrder As New Dictionary(Of String, Long)
    ''' <summary>
    ''' ReadOnly fixes the collection instance, but its contents can still change.
    ''' </summary>
    Private ReadOnly _menuClones As New HashSet(Of Integer)
    Private ReadOnly _menuSvgCache As New Dictionary(Of String, SvgImage)
    Private _differenceColumnsShownOnce As Boolean
    Private _quickFilter As Integer
    Private _printFilterLines As New List(Of String)
    Private _lineDefaultsApplied As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Components are released only on an explicit Dispose, and only if the container
            ' exists.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' The Finally block makes the base cleanup run even if releasing components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
