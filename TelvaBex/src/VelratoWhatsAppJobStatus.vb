''' <summary>
''' State of one outbox job, stored in TblWhatsAppOutbox.JobStatus (CHECK JobStatus IN (0..7));
''' 4 is the sent state, 5 to 7 are the other ends.
''' </summary>
Public Enum VelratoWhatsAppJobStatus As Byte
    Pending = 0
    Claimed = 1
    Uploading = 2
    Sending = 3
    Accepted = 4
    Failed = 5
    UnknownOutcome = 6
    Cancelled = 7
End Enum
