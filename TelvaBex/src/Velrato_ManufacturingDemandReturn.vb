Option Strict On
Option Explicit On

''' <summary>تعريف فاتورة واحدة في مستند مشبوك بالطلب.
''' One invoice key in a demand-linked document.</summary>
Public NotInheritable Class VelratoManufacturingDemandInvoiceKey
    ''' <summary>نوع FatouraType.
    ''' FatouraType domain value.</summary>
    Public Property DocumentType As Long
    ''' <summary>رقم الفاتورة.
    ''' Invoice header identifier.</summary>
    Public Property FatoraID As Long
End Class

''' <summary>نطاق الطلب بين مرحلتي البحث والحذف.
''' Demand scope between find and delete phases.</summary>
Public NotInheritable Class VelratoManufacturingDemandSelection
    ''' <summary>مفاتيح RecID المعتمدة لصف واحد لكل SKU.
    ''' One-row-per-SKU RecID keys.</summary>
    Public Property MovementIDs As New List(Of Long)()
    ''' <summary>الفواتير الكاملة التي تنطبق عليها العملية.
    ''' Fully applicable invoices.</summary>
    Public Property Invoices As New List(Of VelratoManufacturingDemandInvoiceKey)()
    ''' <summary>فواتير الإرجاع التي قد ُتقبل إذا نتج الحذف عن إلغائها.
    ''' Return invoices that may be accepted only if deletion results from cancellation.</summary>
    Public Property ReturnCandidateInvoices As New List(Of VelratoManufacturingDemandInvoiceKey)()
End Class
