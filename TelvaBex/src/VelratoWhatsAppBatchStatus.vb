''' <summary>
''' State of a send batch, stored in TblWhatsAppBatch.Status (CHECK Status IN (0,1,2,3,4)); the
''' pause and resume statements match 0, 1 and 2 by number, and 3 marks a batch the queue completed.
''' </summary>
Public Enum VelratoWhatsAppBatchStatus As Byte
    Pending = 0
    Active = 1
    Paused = 2
    Cancelled = 4
End Enum
