Option Strict On
Option Explicit On

Imports System.Collections.Generic

''' <summary>
''' Raw input for one extraction. Strings start empty rather than Nothing, so fields unused by the
''' chosen source type still read as empty.
''' </summary>
Public Class VelratoInvoiceItemInputPayload
    ''' <summary>
    ''' Type of user input source for this payload.
    ''' Supported values: text, voice, image, file.
    ''' </summary>
    Public Property SourceType As String = ""

    ''' <summary>
    ''' Raw text payload when SourceType = text.
    ''' </summary>
    Public Property Text As String = ""

    ''' <summary>
    ''' Optional short title for image/file inputs.
    ''' </summary>
    Public Property Caption As String = ""

    ''' <summary>
    ''' Local file path when SourceType = image/file.
    ''' </summary>
    Public Property LocalFilePath As String = ""

    ''' <summary>
    ''' Original file name for image/file inputs.
    ''' </summary>
    Public Property FileName As String = ""

    ''' <summary>
    ''' Optional MIME type used by downstream recognizers.
    ''' </summary>
    Public Property MimeType As String = ""
End Class

''' <summary>
''' One recognised invoice line. Price and Total are Nullable so a value not found in the phrase
''' stays Nothing instead of reading as 0; Quantity starts at 1 and Confidence at 0 until a parser
''' sets them.
''' </summary>
Public Class VelratoInvoiceExtractedItemLine
    ''' <summary>
    ''' Item phrase from the user message (not fully normalized yet).
    ''' </summary>
    Public Property ItemText As String = ""

    ''' <summary>
    ''' Item code if explicitly mentioned by the user.
    ''' </summary>
    Public Property ItemCode As String = ""

    ''' <summary>
    ''' Normalized item description.
    ''' </summary>
    Public Property Description As String = ""

    ''' <summary>
    ''' Quantity expressed by user. Defaults to 1 when missing.
    ''' </summary>
    Public Property Quantity As Decimal = 1D

    ''' <summary>
    ''' Unit price if captured directly in the same item phrase.
    ''' </summary>
    Public Property Price As Decimal?

    ''' <summary>
    ''' Total line amount if captured directly in the same item phrase.
    ''' </summary>
    Public Property Total As Decimal?

    ''' <summary>
    ''' Additional free-form user note attached to the item.
    ''' </summary>
    Public Property Note As String = ""

    ''' <summary>
    ''' Source text line that produced this extracted item.
    ''' </summary>
    Public Property SourceLine As String = ""

    ''' <summary>
    ''' Confidence score (0..1) for parser support.
    ''' </summary>
    Public Property Confidence As Decimal = 0D
End Class

''' <summary>
''' Outcome of one extraction. Each instance gets its own empty StructuredItems list, so callers can
''' add items without creating one; Success is set by the caller, not computed from the list.
''' </summary>
Public Class VelratoInvoiceItemInputExtractionResult
    ''' <summary>
    ''' True when extraction produced at least one item line.
    ''' </summary>
    Public Property Success As Boolean

    ''' <summary>
    ''' Clean text extracted from input (or transcribed text for voice/image).
    ''' </summary>
    Public Property ExtractedText As String = ""

    ''' <summary>
    ''' Structured list of extracted item lines from user message.
    ''' </summary>
    Public Property StructuredItems As New List(Of VelratoInvoiceExtractedItemLine)

    ''' <summary>
    ''' Friendly message for user when extraction is weak/failed.
    ''' </summary>
    Public Property UserMessage As String = ""

    ''' <summary>
    ''' Normalized source type that was actually processed.
    ''' </summary>
    Public Property SourceType As String = ""

    ''' <summary>
    ''' Optional diagnostic (no match / depends on vision service / ...).
    ''' </summary>
    Public Property FailureReason As String = ""
End Class
