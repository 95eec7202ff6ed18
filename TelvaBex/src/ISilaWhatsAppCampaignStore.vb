''' <summary>
''' Batch store: CreateBatch takes options and a read-only list of enqueue requests and returns the
''' batch Guid that GetBatch, Pause, Resume and Cancel take; those last three answer with a Boolean.
''' </summary>
Public Interface ISilaWhatsAppCampaignStore
    Function CreateBatch(ByVal options As VelratoWhatsAppBatchOptions, ByVal requests As System.Collections.Generic.IReadOnlyList(Of SilaWhatsAppEnqueueRequest)) As System.Guid
    Function GetBatch(ByVal batchId As System.Guid) As VelratoWhatsAppBatchSummary
    Function Pause(ByVal batchId As System.Guid) As Boolean
    Function [Resume](ByVal batchId As System.Guid) As Boolean
    Function Cancel(ByVal batchId As System.Guid) As Boolean
End Interface
