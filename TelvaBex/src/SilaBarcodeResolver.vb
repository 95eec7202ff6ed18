' Turns a scanned or typed barcode into an item reference. The text has its digits normalized to
' Western form and is trimmed. It is then looked up among the barcodes of items that are not
' soft-deleted. A single hit becomes the resolved entity, several hits become suggestions, and no
' hit leaves the result empty.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient

''' <summary>
''' محلل الباركود:
''' - يوحد الباركود (تحويل الأرقام العربية إلى لاتينية إذا كان الباركود يحتوي على أرقام عربية)
''' - يحاول مطابقة الباركود في TblBarcode.ItemBarcode (مطابقة تامة أولاً، ثم يقترح عند وجود أكثر من تطابق)
''' </summary>
Public NotInheritable Class SilaBarcodeResolver
    Private Sub New()
    End Sub

    Public Shared Function Resolve(barcodeText As String) As SilaEntityResolutionResult
        ' The result keeps the original text; a null or blank barcode returns it with nothing
        ' resolved and no suggestions.
        Dim result As New SilaEntityResolutionResult("barcode", barcodeText)
        Dim cleanBarcode As String = VelratoCanonicalTerms.NormalizeDigitsToWestern(If(barcodeText, "")).Trim()
        If cleanBarcode = "" Then Return result

        ' Both sides are compared as NVARCHAR(100) text, matching the parameter size. TOP 20 caps
        ' how many suggestions can come back, and they are ordered by item name.
        Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 20
  i.ItemID,
  i.ItemName,
  CONVERT(NVARCHAR(100), b.ItemBarcode) AS ItemBarcode
FROM TblBarcode b
INNER JOIN TblItem i ON i.ItemID = b.ItemID
WHERE " & SilaBusinessRules.SoftDeletePredicate("i", "Del") & "
  AND CONVERT(NVARCHAR(100), b.ItemBarcode) = @barcode
ORDER BY i.ItemName",
            New SqlParameter() {
                New SqlParameter("@barcode", SqlDbType.NVarChar, 100) With {.Value = cleanBarcode}
            },
            Nothing)

        ' Exactly one row is an unambiguous exact match, so it is marked Resolved and returned at
        ' once.
        If dt.Rows.Count = 1 Then
            Dim row As DataRow = dt.Rows(0)
            result.ResolvedEntity = New VelratoEntityRef("item") With {
                .Id = Convert.ToInt32(row("ItemID")),
                .Name = Convert.ToString(row("ItemName")).Trim(),
                .Text = Convert.ToString(row("ItemName")).Trim(),
                .Code = Convert.ToString(row("ItemBarcode")).Trim(),
                .MatchMode = "barcode_exact",
                .Resolved = True
            }
            Return result
        End If

        ' Reached with zero rows or with two or more rows. Each row becomes an unresolved
        ' suggestion with the same 0.99 score, since every row matched the barcode exactly.
        For Each row As DataRow In dt.Rows
            result.Suggestions.Add(New VelratoSuggestionOption With {
                .EntityType = "item",
                .EntityId = Convert.ToInt32(row("ItemID")),
                .Label = Convert.ToString(row("ItemName")).Trim(),
                .SecondaryLabel = Convert.ToString(row("ItemBarcode")).Trim(),
                .Score = 0.99D,
                .MatchMode = "barcode_exact"
            })
        Next

        Return result
    End Function
End Class
