' Holds this XtraForm's instance state: public properties a caller can set before use (form and
' sheet type numbers, a TblFatoraNo and selected fatora ID, and initial store and tree-cost IDs
' and names), plus private flags, IDs, texts and keyed collections, all starting at the defaults
' shown. The constructor only builds the designer controls, and Dispose frees the designer
' container before the base form.
Partial Public Class FrmItemJardMemo
    Inherits DevExpress.XtraEditors.XtraForm

    Public Property FormType_Number As Long = 24
    Public Property DocumentType_Sheet As Long = 0

    Public Property TblFatoraNo As String = ""
    Public Property SelectedFatoraID As Long = 0

    Public Property InitialStoreID As Long = 0
    Public Property InitialStoreName As String = ""
    Public Property InitialTreeCostID As Long = 0
    Public Property InitialTreeCostName As String = ""

    Private SheetAllowFatoraItemGroupSheet As Boolean = False
    Private IsLoading As Boolean = False
    ''' <summary>
    ''' Each form instance gets its own FrmSearchItem the moment it is constructed, not when a
    ''' search is first needed.
    ''' </summary>
    Private TempFrmSearchItem As New FrmSearchItem


    '============================ ApprovedMemo properties ============================
    Private CurrentSessionStatus As String = ""
    Private CurrentFatoraID As Long = 0
    Private CurrentDocumentNo As String = ""
    Private CurrentQaidID As Long = 0
    Private CurrentApprovedWithWarning As Boolean = False
    Private CurrentApprovalWarningText As String = ""
    Private CurrentSessionDateText As String = ""

    Private CanChangeStore As Boolean = True
    Private CanChangeTreeCost As Boolean = True
    Private SheetFatoraStoreID As Long = 0
    Private SheetFatoraTreeCostID As Long = 0

    Private SheetHasConfiguredItemGroups As Boolean = True
    Private EmptyItemGroupsWarningShown As Boolean = False

    Private CurrentItemHasSlahia As Boolean = False
    Private SelectedItemCategoryID As Long = 0
    Private SkipAutomaticDraftOpen As Boolean = False

    Private NewWorkspacePreviousSessionID As Long = 0

#Region "Side entry support"
    Private _sessionTyped As Boolean = False
    Private _sessionShownText As String = ""
    Private SideEntryBaseline As String = ""
    Private ReadOnly _baseTips As New Dictionary(Of DevExpress.XtraEditors.BaseControl, String)()
    ''' <summary>
    ''' Ordinal keys are case-sensitive, so "a1" and "A1" would map to two separate rows.
    ''' </summary>
    Private ReadOnly _rowIndex As New Dictionary(Of String, DataRow)(StringComparer.Ordinal)
    Private _canViewAmounts As Boolean = True
    ''' <summary>
    ''' Starts at -1 rather than 0, so its initial value differs from the 0 defaults of the other
    ''' store ID fields.
    ''' </summary>
    Private _lookupStoreID As Long = -1
    ''' <summary>
    ''' OrdinalIgnoreCase makes these lookups ignore letter case, unlike the Ordinal-keyed
    ''' collections in this region.
    ''' </summary>
    Private ReadOnly _scanBarcodes As New Dictionary(Of String, ScanTarget)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _itemCodes As New Dictionary(Of Long, String)()
    Private ReadOnly _codeToItem As New Dictionary(Of String, Long)(StringComparer.OrdinalIgnoreCase)
    Private _quickFilter As String = "All"
    Private ReadOnly _stickyKeys As New HashSet(Of String)(StringComparer.Ordinal)
    Private ReadOnly _saveQueue As New List(Of SaveRequest)()
    Private ReadOnly _saveStates As New Dictionary(Of String, String)(StringComparer.Ordinal)
    Private ReadOnly _saveErrors As New Dictionary(Of String, String)(StringComparer.Ordinal)
    Private ReadOnly _saveWarnings As New Dictionary(Of String, String)(StringComparer.Ordinal)
    Private ReadOnly _requested As New Dictionary(Of String, SaveRequest)(StringComparer.Ordinal)
    Private ReadOnly _revealAfterSave As New HashSet(Of String)(StringComparer.Ordinal)
    Private _quickUnitFactor As Decimal = 1D
    Private _recountKey As String = ""
    Private _recountOldFactor As Decimal = 1D
#End Region

    ''' <summary>
    ''' VB runs the field initializers above, such as the new FrmSearchItem, before
    ''' InitializeComponent is called here.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' AndAlso skips components.Dispose when no designer container exists; when disposing is
        ' False, only the base class cleans up.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
