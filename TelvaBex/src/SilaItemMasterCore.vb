' Provides shared helpers that normalize display names and item codes, validate codes against the
' 50-character limit, and build zero-padded series codes.
Imports System.Globalization
Imports System.Text.RegularExpressions

Public NotInheritable Class SilaItemMasterCore
    Public Const MaximumItemCodeLength As Integer = 50

    Private Sub New()
    End Sub

    Public Shared Function NormalizeLegacyDisplayName(value As String) As String
        Dim normalized = (If(value, "")).Replace(ChrW(160).ToString(), " ")
        Return Regex.Replace(normalized, "\s+", " ").Trim()
    End Function

    Public Shared Function NormalizeItemCode(value As String) As String
        Return (If(value, "")).Trim()
    End Function

    Public Shared Function ValidateItemCode(value As String) As VelratoItemCodeValidationResult
        Dim trimmed As String = NormalizeItemCode(value)
        ' Null, empty and whitespace-only input all end up here as Required.
        If trimmed = "" Then Return VelratoItemCodeValidationResult.Failure(SilaItemCodeValidationStatus.Required, trimmed, "ITEM_CODE_REQUIRED", 0L)
        ' Length is measured after trimming, so 50 characters plus surrounding spaces still
        ' passes.
        If trimmed.Length > MaximumItemCodeLength Then Return VelratoItemCodeValidationResult.Failure(SilaItemCodeValidationStatus.TooLong, trimmed, "ITEM_CODE_TOO_LONG", 0L)
        Return VelratoItemCodeValidationResult.Success(trimmed)
    End Function

    Public Shared Function FormatSeriesCode(prefix As String, nextNumber As Long, digitCount As Integer, suffix As String) As String
        If digitCount < 1 OrElse digitCount > MaximumItemCodeLength Then
            Throw New ArgumentOutOfRangeException(NameOf(digitCount), "Digit count must be between 1 and 50.")
        End If
        If nextNumber < 0 Then Throw New ArgumentOutOfRangeException(NameOf(nextNumber), "The next series number cannot be negative.")
        ' "D" pads to at least digitCount digits without truncating: 7 with 4 digits gives "0007",
        ' while 12345 gives "12345".
        Dim numberPart = nextNumber.ToString("D" & digitCount.ToString(CultureInfo.InvariantCulture), CultureInfo.InvariantCulture)
        Dim itemCode = prefix & numberPart & suffix
        ' VB's & treats a Nothing prefix or suffix as empty, and the combined, untrimmed length is
        ' what gets checked here.
        If itemCode.Length > MaximumItemCodeLength Then Throw New ArgumentException("The formatted item code cannot exceed 50 characters.")
        Return itemCode
    End Function
End Class
