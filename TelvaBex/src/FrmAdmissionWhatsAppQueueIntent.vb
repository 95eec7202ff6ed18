Imports DevExpress.XtraReports.UI

''' <summary>
''' What one admission-form send puts on the WhatsApp queue: the runtime that queues it, the
''' filled report exported as the PDF attachment (SaveDocument), its number, and the doctor's
''' account, which takes the phone typed for it when it had none. Save is the enqueue step the
''' report-send workflow calls.
''' </summary>
Public Class FrmAdmissionWhatsAppQueueIntent
    Public ReadOnly Property Runtime As SilaWhatsAppCenterRuntime
    Public ReadOnly Property EnterNo As Long
    Public Property DataReport As XtraReport
    Public Property DataNo As String = ""
    Public Property dataDocName As Long?

    Public Sub New(runtime As SilaWhatsAppCenterRuntime, enterNo As Long)
        InitializeComponent()
        Me.Runtime = runtime
        Me.EnterNo = enterNo
    End Sub

    Public Sub SaveDocument(path As String)
        DataReport.ExportToPdf(path)
    End Sub

    Public Function Save(requestId As Guid, recipient As String, message As String, attachment As SilaWhatsAppOutboxAttachment) As SilaWhatsAppOutboxJob
        Return Runtime.Enqueue(requestId, recipient, message, "Admission", If(DataNo <> "", DataNo, EnterNo.ToString(Globalization.CultureInfo.InvariantCulture)), Nothing, Nothing, attachment, dataDocName)
    End Function
End Class
