Partial Public Class FrmFatora : Inherits DevExpress.XtraEditors.XtraForm

    ''' <summary>
    ''' None is 0, the default for an unassigned field of this type, so a fresh queue holds no
    ''' command.
    ''' </summary>
    Private Enum CashierQueueCommand
        None = 0
        Approve = 1
        ShiftApprove = 2
        ApproveAndPrint = 3
        NewInvoice = 4
    End Enum

    Public Delegate Sub CrmHeaderSavedEventHandler(ByVal documentType As Integer, ByVal documentId As Long)

    Private Enum EntryGlyphKind
        None = 0
        ''' <summary>Draft or Formal row: a red ✕, clickable to remove the row.</summary>
        [Delete] = 1
        ''' <summary>A formal row of a marble sale sheet: a slab glyph (don't-sell
        ''' when Sold is off), clickable to toggle Sold.</summary>
        Marble = 2
    End Enum

    ''' <summary>
    ''' Full is 0, so a mode variable that is never assigned requests a full refresh.
    ''' </summary>
    Public Enum FatoraGridRefreshMode
        Full = 0
        SingleRow = 1
        TotalsOnly = 2
        AppendNewRows = 3
    End Enum

    ''' <summary>
    ''' A Structure, so each assignment copies every field; changing one copy leaves the others as
    ''' they were.
    ''' </summary>
    Private Structure FatoraPrintSnapshot
        Public FatoraID As Long
        Public AdmissionNoText As String
        Public DisplayNo As String
        Public TreeID As Long
        Public CurrID As Long
        Public CurrSarf As Decimal
        Public TreeName As String
        Public TreeOnlyName As String
        Public MobileNo As String
        Public FatoraNote As String
        Public FatoraDetailsNote As String
        Public FatoraPCs As String
        Public CurrFatoraAlsafy As Decimal
        Public StoreName As String
        Public FromStoreName As String
        Public ToStoreName As String
        Public FromTreeCostID As Long
        Public FromTreeCostName As String
        Public ToTreeCostName As String
        Public FromStoreAmen As String
        Public ToStoreAmen As String
        Public HajezID As String
        Public RoomName As String
        Public CheckInDateText As String
        Public CheckOutDateText As String
        Public RealCheckOutDateText As String
        Public EstehqaqInfo As String
        Public GarmetraAmalID As Long
        Public GarmetraAmalName As String
        Public TypeFatora As String
        Public GroupFatora As String
        Public AltasnefFatora As String
        Public TalabyaID As Long
        Public TreeID_Card As Long
        Public CurrFatoraAlmadfoCard As Decimal
        Public FatoraTypeText As String
        Public CurrName As String
        Public CurrDisplayName As String
        Public EntajInfo As String
        Public EntajTaslemInfo As String
    End Structure

    ''' <summary>
    ''' No member is 0, so a gate variable that is never assigned reads as none of Proceed, Cancel
    ''' or Hold.
    ''' </summary>
    Private Enum OrderWfApproveGate
        Proceed = 1  ' validated + price-gated -> the post runs
        Cancel = 2   ' declined at the order gate, or the operator backed out
        Hold = 3     ' declined at the locked-unit gate -> hold for a manager
    End Enum

    ''' <summary>
    ''' NoPointer is 0, the default result before any lookup.
    ''' </summary>
    Private Enum ProformaTarget
        NoPointer = 0
        NotFound = 1
        Ambiguous = 2
        Found = 3
    End Enum

End Class
