Public NotInheritable Class SilaDeskLine
    Public LineId As String = String.Empty
    Public Item As SilaSnapItem
    Public Unit As SilaSnapUnit
    Public Quantity As Decimal
    ''' <summary>
    ''' A null Price means no price is set; Total then returns 0 instead of throwing, so a priced
    ''' line and an unpriced one can be added together in sums.
    ''' </summary>
    Public Price As Decimal?
    Public ListPrice As Decimal?
    Public FreePrice As Boolean
    Public PriceTyped As Boolean
    Public Hidden As Boolean
    Public Blocked As Boolean
    Public Barcode As String = String.Empty
    Public ItemRef As String = String.Empty
    Public UnitLineId As String = String.Empty
    Public NoPrice As Boolean
    Public KeepPrice As Boolean
    ''' <summary>
    ''' Each line gets its own empty list when created, so code can add serials without a null check
    ''' unless the field is reassigned.
    ''' </summary>
    Public Serials As New List(Of String)()
    Public Expiry As Date?
    Public NotCounted As Boolean
    Public AutoZero As Boolean
    'إجمالي المفردة
    Public ReadOnly Property Total As Decimal
        Get
            If Not Price.HasValue Then Return 0D
            ' The result is rounded to three decimals using Decimal.Round's default to-even rule.
            ' For example, 1.3333 × 3 = 3.9999 becomes 4.000, and a midpoint such as 0.1005 × 5 =
            ' 0.5025 becomes 0.502.
            Return Decimal.Round(Price.Value * Quantity, 3)
        End Get
    End Property
End Class

Public NotInheritable Class SilaDeskDocument
    ''' <summary>
    ''' A new document starts in Sale mode with Payment set to "cash". Every other header field
    ''' starts at zero, empty or False until the caller fills it in.
    ''' </summary>
    Public Mode As SilaDeskMode = SilaDeskMode.Sale
    Public SheetId As Long
    Public AccountId As Long
    Public Payment As String = "cash"
    Public StoreId As Integer
    Public CurrencyId As Integer
    Public Discount As Decimal
    Public Note As String = String.Empty
    ''' <summary>
    ''' Item lines and journal lines are two separate lists on the same document; nothing in this
    ''' class keeps them in step or totals either one.
    ''' </summary>
    Public Lines As New List(Of SilaDeskLine)()
    Public CashBoxId As Long
    Public Amount As Decimal
    Public ToStoreId As Integer
    Public InTransit As Boolean
    Public AccountRef As String = String.Empty
    Public JournalLines As New List(Of SilaDeskJournalLine)()
    Public CardName As String = String.Empty
    Public CardMobile As String = String.Empty
    Public CardAddress As String = String.Empty
    Public CardCode As String = String.Empty
    Public CardUnit As String = String.Empty
    Public CardPrice As Decimal
    Public CardIsService As Boolean
    Public CardCategoryId As Long
    Public CardCategoryRef As String = String.Empty
    Public CurrencyAccountId As Long
    Public Rate As Decimal
    Public HeaderAccountId As Long
    Public Remaining As Decimal
    Public EditOfSeq As Long
    Public EditOfRef As String = String.Empty
    Public EditOfRequestId As String = String.Empty
    '''ارقام تسلسلية مُحمّلة من السجل وغير مُزالة — مفاتيحها مُبسّطة 
    Public EditSerials As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Public ApproveOnArrival As Boolean
    Public CountScope As String = String.Empty
    Public Classification As Integer

End Class
Public NotInheritable Class SilaDeskEditResult
    Public Ok As Boolean
    Public Document As SilaDeskDocument
    Public Message As String = String.Empty
    ''' <summary>
    ''' ReadOnly fixes only the list reference: notes can still be added or cleared, but the list
    ''' itself cannot be swapped for another.
    ''' </summary>
    Public ReadOnly Notes As New List(Of String)()
End Class
Public NotInheritable Class SilaDeskJournalLine
    Public LineId As String = String.Empty
    Public AccountId As Long
    Public AccountName As String = String.Empty
    ''' <summary>
    ''' Debit and Credit are independent amounts; nothing here stops both from being non-zero on the
    ''' same journal line.
    ''' </summary>
    Public Debit As Decimal
    Public Credit As Decimal
    Public Note As String = String.Empty
End Class

Public NotInheritable Class SilaDeskParty
    Public Id As Long
    Public Name As String = String.Empty
    Public Number As String = String.Empty
    Public Mobile As String = String.Empty
    Public [Ref] As String = String.Empty
    Public Pending As Boolean
    Public Supplier As Boolean
End Class

Public NotInheritable Class SilaDeskPendingItem
    Public RequestId As String = String.Empty
    Public Name As String = String.Empty
    ''' <summary>
    ''' Null means the pending item has no price yet, which is different from a price of zero.
    ''' </summary>
    Public Price As Decimal?
    Public Item As SilaSnapItem
    Public Confirmed As Boolean
End Class

Public NotInheritable Class SilaDeskPendingCategory
    Public RequestId As String = String.Empty
    Public Name As String = String.Empty
End Class

Public NotInheritable Class SilaDeskCategoryChoice
    Public Id As Long
    Public [Ref] As String = String.Empty
    Public Name As String = String.Empty
    Public Path As String = String.Empty
    Public Pending As Boolean
End Class

Public NotInheritable Class SilaDeskTotals
    Public LineCount As Integer
    Public Quantity As Decimal
    Public Total As Decimal
    Public Discount As Decimal
    Public Net As Decimal
    ''' <summary>
    ''' A fresh totals object has a rate of 1 and shows amounts. Nothing in this class derives Net
    ''' or LocalNet from the other fields; the caller must set them.
    ''' </summary>
    Public Rate As Decimal = 1D
    Public LocalNet As Decimal
    Public ShowsAmounts As Boolean = True
End Class

Public NotInheritable Class SilaDeskAddResult
    Public Added As Boolean
    Public NotFound As Boolean
    Public Line As SilaDeskLine
    Public Message As String = String.Empty
    'صنف  برقم يقبل أكثر من صلاحية — نطلب الشاشة اختيار صلاحية
    Public ChooseExpiry As Boolean
    ''' <summary>
    ''' These are read together with ChooseExpiry; when it is False they keep their defaults,
    ''' Nothing and 0.
    ''' </summary>
    Public ExpiryItem As SilaSnapItem
    Public ExpiryUnitId As Integer
End Class

Public NotInheritable Class SilaDeskPrintOutcome
    'طُلب الطباعة
    Public Requested As Boolean
    ''' <summary>
    ''' Requested and Printed are separate flags, so a print that was asked for but did not happen
    ''' can be told apart from no print request at all.
    ''' </summary>
    Public Printed As Boolean
    Public FailedPrinter As String = String.Empty
    Public Line As String = String.Empty
End Class

Public NotInheritable Class SilaDeskSaveResult
    ''' <summary>
    ''' Check, Entry and Print are object references that default to Nothing; callers should test
    ''' them before reading their members.
    ''' </summary>
    Public Status As SilaDeskSaveStatus
    Public Check As SilaDeskCheck
    Public Entry As SilaOfflineEntry
    Public Number As String = String.Empty
    Public ClockAdjusted As Boolean
    'مدة الالتقاط
    Public CaptureMilliseconds As Double
    Public Print As SilaDeskPrintOutcome
    'سبب الإيقاف 
    Public Message As String = String.Empty
End Class
Public NotInheritable Class SilaDeskDayTotals
    'عدد فواتير المبيعات
    Public SaleCount As Integer
    'عدد فواتير المرتجعات
    Public ReturnCount As Integer
    'عدد المقبوضات
    Public CollectionCount As Integer
    Public SaleSum As Decimal
    Public ReturnSum As Decimal
    Public CollectionSum As Decimal
    Public CashCollected As Decimal
    Public OtherCount As Integer
    ''' <summary>
    ''' Defaults to True here, while SilaDeskShiftSummary.HasAmounts defaults to False, so an unset
    ''' flag has opposite meanings in the two classes.
    ''' </summary>
    Public HasAmounts As Boolean = True
End Class
''' <summary>
''' Unlike the field-based classes in this file, this one uses auto-implemented properties, which
''' property-based data binding can see.
''' </summary>
Public NotInheritable Class SilaDeskQueueRow
    Public Property Seq As Long
    Public Property [Ref] As String = String.Empty
    Public Property Kind As String = String.Empty
    Public Property KindText As String = String.Empty
    Public Property CapturedLocal As Date
    Public Property State As String = String.Empty
    Public Property StateText As String = String.Empty
    Public Property OfficialNo As String = String.Empty
    Public Property Reason As String = String.Empty
    Public Property Voided As Boolean
    Public Property CanVoid As Boolean
    Public Property CanEdit As Boolean
    Public Property EditTip As String = String.Empty
    Public Property CanPrint As Boolean
    '''الحساب أو الصندوق 
    Public Property Account As String = String.Empty
    Public Property ApprovedByOwner As Boolean
End Class

Public NotInheritable Class SilaDeskDetails
    Public Row As SilaDeskQueueRow
    Public Account As String = String.Empty
    Public BookName As String = String.Empty
    Public Payment As String = String.Empty
    Public Note As String = String.Empty
    ''' <summary>
    ''' Discount, Net and Amount are stored as text, so they hold values already formatted for
    ''' display, not numbers to calculate with.
    ''' </summary>
    Public Discount As String = String.Empty
    Public Net As String = String.Empty
    Public Amount As String = String.Empty
    ''' <summary>
    ''' Both lists are created empty with the object and cannot be replaced, only filled.
    ''' </summary>
    Public ReadOnly Parts As New List(Of String)()
    Public ReadOnly Lines As New List(Of SilaDeskDetailLine)()
End Class

Public NotInheritable Class SilaDeskVoidResult
    Public Ok As Boolean
    Public Message As String = String.Empty
End Class

Public NotInheritable Class SilaDeskShiftState
    Public Visible As Boolean
    Public CanOpen As Boolean
    Public CanClose As Boolean
    Public IsOpen As Boolean
    ''' <summary>
    ''' OpenLocal keeps its default Date value unless it is set, so it only means something when
    ''' IsOpen is True.
    ''' </summary>
    Public OpenLocal As Date
    Public ShiftNo As String = String.Empty
    Public ShiftId As Long
    '''مرجع قيد الافتتاح المؤكَّد.
    Public OpenRef As String = String.Empty
    Public OpenSeq As Long
    Public HasCardBox As Boolean
    Public Line As String = String.Empty
End Class


Public NotInheritable Class SilaDeskShiftSummary
    ''' <summary>
    ''' HasAmounts starts False, so a summary hides its amounts until the code that fills it sets
    ''' this flag.
    ''' </summary>
    Public HasAmounts As Boolean
    Public SaleCount As Integer
    Public SaleCash As Decimal
    Public SaleCard As Decimal
    Public SaleCredit As Decimal
    Public ReturnCount As Integer
    Public ReturnCash As Decimal
    Public ReturnCredit As Decimal
    Public CollectionCount As Integer
    Public CollectionSum As Decimal
    Public PaymentCount As Integer
    Public PaymentSum As Decimal
End Class
