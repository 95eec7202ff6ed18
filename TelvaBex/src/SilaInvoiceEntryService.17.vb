' Declares status enums nested in the invoice entry service: a repricing journal outcome and saved
' or deleted modes for barcode and car state.
Imports System.Security.Cryptography
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaInvoiceEntryService

    Friend Enum SilaOrderRepricingJournalOutcome
        ''' <summary>
        ''' Zero makes None the value of any unset field of this type.
        ''' </summary>
        None = 0
        Rebuilt = 1
        LockedPending = 2
    End Enum

    Public Enum WebBarcodeStateMode
        Saved = 0
        Deleted = 1
    End Enum

    Public Enum WebCarStateMode
        Saved = 0
        Deleted = 1
    End Enum

End Class
