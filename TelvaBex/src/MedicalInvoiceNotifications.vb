' Carries the identifiers of a committed medical invoice to subscribers through one shared event.
' The event args capture a company key built by CompanyIdentity along with the document, invoice,
' patient and department numbers. NotifyCommitted then calls each subscriber in turn, and a
' handler that throws is traced while the remaining handlers still run.
Imports System.Data.SqlClient

Public NotInheritable Class MedicalInvoiceCommittedEventArgs
    Inherits EventArgs

    Public ReadOnly Property CompanyKey As String
    Public ReadOnly Property DocumentType As Long
    Public ReadOnly Property FatoraID As Long
    Public ReadOnly Property SickNo As Long
    Public ReadOnly Property Departments As Long()

    Public Sub New(connectionString As String, document As Long, invoice As Long, patient As Long, clinics As IEnumerable(Of Long))
        CompanyKey = MedicalInvoiceNotifications.CompanyIdentity(connectionString)
        DocumentType = document
        FatoraID = invoice
        SickNo = patient
        ' Repeated department numbers are removed, so each department appears once.
        Departments = clinics.Distinct.ToArray
    End Sub
End Class

Public NotInheritable Class MedicalInvoiceNotifications

    Public Shared Event InvoiceServicesCommitted As EventHandler(Of MedicalInvoiceCommittedEventArgs)

    Public Shared Function CompanyIdentity(connectionString As String) As String
        Dim builder As New SqlConnectionStringBuilder(connectionString)
        ' The key joins server and database in upper case, e.g. "Data Source=srv;Initial
        ' Catalog=Clinic" gives "SRV|CLINIC", so differing letter case still gives equal keys.
        Return builder.DataSource.ToUpperInvariant & "|" & builder.InitialCatalog.ToUpperInvariant
    End Function

    Public Shared Sub NotifyCommitted(args As MedicalInvoiceCommittedEventArgs)
        If args Is Nothing Then Return
        Dim handlers = InvoiceServicesCommittedEvent
        If handlers Is Nothing Then Return
        For Each handler As EventHandler(Of MedicalInvoiceCommittedEventArgs) In handlers.GetInvocationList
            Try
                ' The event is shared, so the sender passed is Nothing.
                handler(Nothing, args)
            Catch ex As Exception
                Trace.TraceError("Invoice refresh: " & ex.Message)
            End Try
        Next
    End Sub
End Class
