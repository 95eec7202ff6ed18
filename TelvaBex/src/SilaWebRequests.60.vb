' Groups the plain data holders that the other parts of this partial class pass between their
' steps, nested so they stay private to it. Most are bags of public fields with no behaviour.
' Where a few carry rules, the rule is in a small member: BookAllowed for branch booking, IsEmpty
' for document dimensions, Skips for field filtering, and HasColumns for patches. String fields
' are usually initialised to "" and lists, sets and dictionaries are created with their owner, so
' callers can append or compare without null checks. Object references such as DataRow and JObject
' fields are left as Nothing until a caller assigns them.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Linq
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    Friend NotInheritable Class EditDefaults
        Public StoreID As Integer
        Public CostCenterID As Integer
        Public CashBoxID As Integer
        Public DebitCostCenterID As Integer
        Public CreditCostCenterID As Integer
        Public CurrencyID As Integer
        Public Rate As Decimal
        Public CardTreeID As Integer
    End Class

    ''' <summary>
    ''' Ref and Device start as "" rather than Nothing. CapturedUtc stays at DateTime.MinValue until
    ''' set, because a DateTime field has no null state.
    ''' </summary>
    Friend NotInheritable Class OfflineCapture
        Public Ref As String = ""
        Public Device As String = ""
        Public CapturedUtc As DateTime
    End Class

    Friend NotInheritable Class ResolvedRef
        Public DocumentID As Long
        ''' <summary>
        ''' Ids has no initialiser, so it is Nothing until assigned, and readers must not assume a
        ''' JObject is present.
        ''' </summary>
        Public Ids As JObject
    End Class

    ''' <summary>
    ''' Header and SheetRow are Nothing on a new instance. DocumentNo begins as "", so string
    ''' comparisons on it work before it is filled.
    ''' </summary>
    Friend NotInheritable Class DocTarget
        Public SheetID As Integer
        Public DocumentID As Integer
        Public Kind As Integer
        Public QaidID As Long
        Public SaveUser As Long
        Public ShiftID As Long
        Public Waiting As Boolean
        Public DocumentNo As String = ""
        Public Header As DataRow
        Public SheetRow As DataRow
    End Class

    Private NotInheritable Class StockKind
        ''' <summary>
        ''' A new StockKind starts with AccountRule "optional" and Pricing "sale". These values
        ''' apply to any instance whose fields are not overwritten, and every Boolean flag starts
        ''' False.
        ''' </summary>
        Public AccountRule As String = "optional"
        Public AccountRoot As String = ""
        Public Pricing As String = "sale"
        Public CheckStock As Boolean
        Public StopPay As Boolean
        Public AllowDiscount As Boolean
        Public DiscountLimit As Boolean
        Public CostFromPrice As Boolean
        Public ApproveFromWeb As Boolean
        Public EntryKey As String = ""
    End Class

    Private NotInheritable Class CardKind
        Public Key As String
        Public RootColumn As String
        Public Permission As String
    End Class

    Private NotInheritable Class ShiftCount
        Public Counted As Decimal
        Public Note As String = ""
        Public Field As String = ""
    End Class

    Private NotInheritable Class MessageAccount
        Public TreeID As Integer
        Public TreeNum As String = ""
        Public TreeName As String = ""
        Public MobileNo As String = ""
        Public CountryCode As String = ""
    End Class

    Private NotInheritable Class MessageDocument
        Public SheetID As Integer
        Public DocumentID As Integer
        Public SheetName As String = ""
        Public DocumentNo As String = ""
        Public AccountID As Integer
    End Class

    ''' <summary>
    ''' SessionID starts as Guid.Empty and WorkBranchIds is created with the instance, so
    ''' BookAllowed can call Contains without a null check.
    ''' </summary>
    Friend NotInheritable Class WebDimensionContext
        Public SessionID As Guid = Guid.Empty
        Public BranchesOn As Boolean
        Public CurrentBranchID As Long
        Public CurrentBranchName As String = ""
        Public MainBranchID As Long
        Public ProjectsOn As Boolean
        Public ProjectRequired As Boolean
        Public WorkAll As Boolean
        Public WorkBranchIds As New List(Of Long)
        Public LastBookBranchID As Long

        ''' <summary>
        ''' Allows at once when branches are off, or when either branch id is zero or negative, or
        ''' when the sheet is in the current branch. Otherwise WorkAll or membership in
        ''' WorkBranchIds decides. For example, with BranchesOn, current 3, sheet 5 and WorkAll
        ''' False, the list {5} gives True and the list {7} gives False.
        ''' </summary>
        Public Function BookAllowed(sheetBranchId As Long) As Boolean
            If Not BranchesOn OrElse CurrentBranchID <= 0L OrElse sheetBranchId <= 0L OrElse sheetBranchId = CurrentBranchID Then
                Return True
            End If
            Return WorkAll OrElse WorkBranchIds.Contains(sheetBranchId)
        End Function
    End Class

    Friend NotInheritable Class DocDims
        Public BranchID As Long
        Public ProjectID As Long
        Public ProjectItemID As Long
        Public BudgetAck As Boolean

        ''' <summary>
        ''' True only when BranchID is zero or negative and ProjectID is not positive. ProjectItemID
        ''' and BudgetAck are ignored, so BranchID 0, ProjectID 0 and ProjectItemID 9 still counts
        ''' as empty.
        ''' </summary>
        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return BranchID <= 0L AndAlso Not (ProjectID > 0L)
            End Get
        End Property
    End Class

    Private NotInheritable Class CurrencySide
        Public Name As String = ""
        Public Code As String = ""
        ''' <summary>
        ''' Body is Nothing until assigned. Numeric fields start at zero and IsBase starts False.
        ''' </summary>
        Public Body As JObject
        Public Account As Integer
        Public Display As String = ""
        Public TreeCurrID As Integer
        Public CurrID As Integer
        Public CurrName As String = ""
        Public StoredRate As Decimal
        Public StoredCost As Decimal
        Public IsBase As Boolean
        Public Rate As Decimal
        Public Cost As Decimal
        Public Amount As Decimal
        Public Local As Decimal
        Public CostCenter As Integer
    End Class

    Friend NotInheritable Class AttachmentRecord
        Public Family As String = ""
        Public SheetID As Long
        Public DocumentID As Long
        Public ArchiveType As Long
        Public ArchiveID As Long
        Public SourceKey As String = ""
        Public Title As String = ""
        Public Locked As Boolean
    End Class

    Private NotInheritable Class ImportSetup
        Public Key As String = ""
        Public Profile As SilaImportProfile
        Public Context As VelratoImportHostContext
        Public FormType As Integer
        Public SheetID As Integer
        Public KindName As String = ""
        Public Prog As DataRow
    End Class

    Private NotInheritable Class ImportLabelSet
        Public Items As New Dictionary(Of Long, String)
        Public Units As New Dictionary(Of Long, String)
        Public Accounts As New Dictionary(Of Long, String)
    End Class

    ''' <summary>
    ''' These fields are Friend rather than Public, and Pdf is a Nothing array until bytes are
    ''' assigned.
    ''' </summary>
    Private NotInheritable Class FinancialMessageCapture
        Friend Recipient As String
        Friend Message As String
        Friend Pdf() As Byte
        Friend FileName As String
        Friend Authority As SilaAiArtifactAuthority.Snapshot
    End Class

    Private NotInheritable Class DesktopCountAnchor
        Public ItemId As Long
        ''' <summary>
        ''' Expiry is nullable, so an absent date is kept apart from any real Date value.
        ''' </summary>
        Public Expiry As Date?
        Public CountMoment As Date
        Public BranchBook As Decimal
    End Class

    Private NotInheritable Class DesktopCountBook
        Public Item As Long
        Public Expiry As Date?
        Public Book As Decimal
    End Class

    Friend NotInheritable Class DesktopReview
        ''' <summary>
        ''' Reasons is ReadOnly. The list reference cannot be replaced, but entries can still be
        ''' added and removed.
        ''' </summary>
        Public ReadOnly Reasons As New List(Of SilaWebRejection)
        Public CapturedDate As Date?
        Public EffectiveDate As Date?
        Public DateCorrected As Boolean
        Public PeriodLocked As Boolean
    End Class

    Friend NotInheritable Class DesktopStockLines
        ''' <summary>
        ''' SerialLicensed and ExpiryEnabled are nullable Booleans, so Nothing stays separate from
        ''' an explicit False.
        ''' </summary>
        Public SerialLicensed As Boolean?
        Public ExpiryEnabled As Boolean?
        ''' <summary>
        ''' The ordinal comparer makes matching exact and case-sensitive, so "a1" and "A1" are
        ''' separate entries while repeated identical serials collapse into one.
        ''' </summary>
        Public ReadOnly DocumentSerials As New HashSet(Of String)(StringComparer.Ordinal)
    End Class

    Friend NotInheritable Class CardField
        Public Key As String
        Public Column As String
        Public Caption As String
        ''' <summary>
        ''' Type is bracketed because it is a Visual Basic keyword. It holds a single character.
        ''' </summary>
        Public [Type] As Char
        Public MaxLength As Integer

        ''' <summary>
        ''' MaxLength is optional and defaults to 0 when the caller omits it.
        ''' </summary>
        Public Sub New(fieldKey As String, fieldColumn As String, fieldCaption As String, fieldType As Char, Optional fieldMaxLength As Integer = 0)
            Key = fieldKey
            Column = fieldColumn
            Caption = fieldCaption
            [Type] = fieldType
            MaxLength = fieldMaxLength
        End Sub
    End Class

    Private NotInheritable Class CardRun
        Public CardId As Long
        Public Number As String = ""
        Public Name As String = ""
        Public Force As Boolean
        ''' <summary>
        ''' Only has no initialiser. When it is Nothing, no key is filtered out.
        ''' </summary>
        Public Only As HashSet(Of String)
        Public ReadOnly Applied As New List(Of String)
        Public ReadOnly Pending As New List(Of String)
        Public ReadOnly Changed As New List(Of String)
        Public ReadOnly Refused As New List(Of String)
        Public ReadOnly Reasons As New List(Of SilaWebRejection)
        Public HistoryChecked As Boolean
        Public HistoryThere As Boolean

        ''' <summary>
        ''' Skips a key only when a filter set exists and lacks that key. With Only = {"name"},
        ''' Skips("phone") is True and Skips("name") is False. With Only Nothing, every key gives
        ''' False.
        ''' </summary>
        Public Function Skips(key As String) As Boolean
            Return Only IsNot Nothing AndAlso Not Only.Contains(key)
        End Function
    End Class

    Private NotInheritable Class CardChange
        Public Field As CardField
        Public OldText As String
        Public NewText As String
        Public NewToken As JToken
    End Class

    Friend NotInheritable Class BranchDocFacts
        Public Family As Char
        Public Before As String
        Public Deleting As Boolean
        Public Book As Integer
        Public Number As String
        Public OriginRef As String
        Public CompanyKey As Long
        Public Key As Long
        Public ConnectionString As String
    End Class

    Private NotInheritable Class ReservationEdit
        Public Request As VelratoReceiptFastSaveRequest
        Public EsalColumns As New List(Of String)
        Public QaidNoColumns As New List(Of String)
        Public Review As New List(Of SilaWebRejection)
    End Class

    Private NotInheritable Class BranchShiftCount
        Public Key As String = ""
        Public Field As String = ""
        Public Note As String = ""
        Public JournalNo As String = ""
        Public Counted As Decimal
        Public Delivered As Decimal
        Public Book As Decimal
        Public Settlement As Long
    End Class

    Private NotInheritable Class ManufacturingLine
        Public LineId As String = ""
        Public Path As String = ""
        Public ItemId As Integer
        Public ItemName As String = ""
        Public UnitId As Integer
        Public Factor As Decimal
        Public Quantity As Decimal
        Public StoreId As Integer
        Public Expiry As Date?
        Public Serials As List(Of String)
        Public Note As String = ""
        Public OutputRef As String = ""
        Public Cost As Decimal
        Public OverheadPercent As Decimal
        Public OverheadAmount As Decimal?
        Public EstimatedPrice As Decimal?
        Public Sort As Integer
        Public IdNumber As Long
    End Class

    Private NotInheritable Class DesktopWorkOrderFields
        Public Family As String = ""
        Public UserNo As Long
        Public Grant As Func(Of String, Boolean)
        Public HeaderWorkOrder As Long
        Public BodyLines As New List(Of String)
        Public Links As New List(Of SilaDocumentLink)
        Public LinkTargetIndex As New List(Of Integer)
        Public LinksRecorded As Boolean
        Public LineWorkOrders As New Dictionary(Of Integer, Long)
        Public RoleWorkOrder As Long
        Public Role As String = ""
    End Class

    Friend NotInheritable Class SilaWebCommissionRow
        Public AccountId As Integer
        Public Rule As String
        Public Note As String
        Public ItemId As Integer
        Public ItemRuleId As Integer
        ''' <summary>
        ''' LineIndex defaults to -1, a value no zero-based list index takes, so an unassigned row
        ''' cannot be mistaken for index 0.
        ''' </summary>
        Public LineIndex As Integer = -1
    End Class

    Friend NotInheritable Class SilaWebAssertedLeg
        Public AccountId As Integer
        Public Net As Decimal
    End Class

    Friend NotInheritable Class SilaWebAssertedTotals
        ''' <summary>
        ''' Each total is nullable, so Nothing stays apart from a stated zero.
        ''' </summary>
        Public Total As Decimal?
        Public Discount As Decimal?
        Public Net As Decimal?
        Public Paid As Decimal?
        Public Remaining As Decimal?
        Public JournalNet As New List(Of SilaWebAssertedLeg)
        Public JournalStated As Boolean
    End Class

    Friend NotInheritable Class DesktopBranchPatch
        Public PriceType As Integer?
        ''' <summary>
        ''' CashBox is a plain Integer, so zero alone cannot show whether a value was given. The
        ''' Boolean beside it is stored separately from the number.
        ''' </summary>
        Public CashBox As Integer
        Public CashBoxStated As Boolean
        ''' <summary>
        ''' Keys compare case-insensitively, so "Price" and "price" are one entry. Calling
        ''' Dictionary.Add with both throws ArgumentException.
        ''' </summary>
        Public Columns As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Public RepRows As List(Of SilaWebCommissionRow)
        Public Asserted As SilaWebAssertedTotals

        ''' <summary>
        ''' True as soon as Columns holds at least one entry. It does not look at PriceType,
        ''' CashBox, RepRows or Asserted.
        ''' </summary>
        Public ReadOnly Property HasColumns As Boolean
            Get
                Return Columns.Count > 0
            End Get
        End Property
    End Class

    Friend NotInheritable Class DesktopAccountTxn
        Public RowUuid As Guid
        Public AccountId As Long
        Public Debit As Boolean
        Public Amount As Decimal
        Public CurrId As Long
        Public TxnDate As Date
        ''' <summary>
        ''' PayloadHash is Nothing until a byte array is assigned.
        ''' </summary>
        Public PayloadHash() As Byte
        Public RowKind As Integer
    End Class

    Private NotInheritable Class DesktopMarbleGroup
        Public GroupID As Guid
        Public MaterialLine As Long
        Public LengthCm As Decimal
        Public WidthCm As Decimal
        Public ThicknessCm As Decimal
        Public PieceCount As Decimal
        Public Parcel As String = ""
        Public SourceBarcode As Long
        Public Version As Long
        Public FreeBase As Boolean
        Public Sketch As String
    End Class

    Private NotInheritable Class DesktopMarbleOperation
        Public OperationID As Guid
        Public GroupID As Guid
        Public Line As Long
        Public ServiceItem As Long
        Public ServiceName As String = ""
        Public SalesUnit As Integer
        Public Edges As Integer
        ''' <summary>
        ''' ManualSales and ManualWage are nullable, so Nothing stays apart from an entered zero.
        ''' SalesQuantity and WageQuantity are plain Decimals that start at 0.
        ''' </summary>
        Public ManualSales As Decimal?
        Public SalesQuantity As Decimal
        Public SellingPrice As Decimal
        Public Technician As Long
        Public TechnicianName As String = ""
        Public WageUnit As Integer
        Public WageKind As Integer
        Public WageRate As Decimal
        Public ManualWage As Decimal?
        Public WageQuantity As Decimal
        Public Sketch As String
    End Class

    Private NotInheritable Class DesktopMarbleCut
        Public GroupID As Guid
        Public Technician As Long
        Public WageKind As Integer
        Public WageRate As Decimal
        ''' <summary>
        ''' A new cut starts with WageUnit 1 and Edges 0. Manual is Nothing until set.
        ''' </summary>
        Public WageUnit As Integer = 1
        Public Edges As Integer = 0
        Public Manual As Decimal?
    End Class

End Class
