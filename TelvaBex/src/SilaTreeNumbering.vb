' Computes the next account numbers in the account tree in three ways. Compute and GetNextSerial
' work only on strings, deriving a child number from the parent number and the previous sibling.
' ComputeNextFreeNumber asks dbo.TblTree for the highest numeric sibling suffix and moves past any
' number already stored, running on the caller's connection and transaction so it sees rows
' written earlier in that transaction. NextFreeNumberFrom opens its own connection to suggest the
' first unused numeric value at or after a typed number, and LongestPrefixParent picks a typed
' number's parent. TreeNumDoted is always the same number with a hyphen inserted after the parent
' prefix.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' مرجع تسلسل ترقيم شجرة الحسابات.
''' </summary>
Public NotInheritable Class SilaTreeNumbering
    ''' <summary>
    ''' Holds a pair of strings: TreeNum is the stored number and TreeNumDoted is its display form;
    ''' both default to "" rather than Nothing.
    ''' </summary>
    Public NotInheritable Class Result
        Public Property TreeNum As String = ""
        Public Property TreeNumDoted As String = ""
    End Class

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Root accounts (parentID 0) take nextCount as their whole number. Other accounts append
    ''' either nextCount, for a first child, or the incremented suffix of the previous sibling.
    ''' </summary>
    Public Shared Function Compute(parentID As Long, parentNum As String, previousNum As String, nextCount As Long, numberingMode As Long) As Result
        Dim countText = nextCount.ToString(CultureInfo.InvariantCulture)
        If parentID = 0 Then
            Return New Result With {.TreeNum = countText, .TreeNumDoted = countText}
        End If

        Dim parent = (If(parentNum, "")).Trim()
        Dim previous = (If(previousNum, "")).Trim()
        ' First child, not padded: parent "12" with nextCount 1 gives "121" and "12-1".
        If previous = "" Then
            Return New Result With {.TreeNum = parent & countText, .TreeNumDoted = parent & "-" & countText}
        End If

        Dim suffixSource = previous
        If numberingMode = 1 Then
            If parent <> "" AndAlso previous.StartsWith(parent, StringComparison.Ordinal) Then suffixSource = previous.Substring(1)
        Else
            ' Strips the parent prefix so only the sibling's own suffix is incremented: parent
            ' "12", previous "1205" gives suffix "05", then "06", so TreeNum "1206" and
            ' TreeNumDoted "12-06".
            If parent <> "" AndAlso previous.StartsWith(parent, StringComparison.Ordinal) Then suffixSource = previous.Substring(parent.Length)
        End If
        ' When the previous number adds nothing to the parent, the parent text itself is passed to
        ' GetNextSerial.
        If suffixSource = "" Then suffixSource = parent

        Dim nextNum = parent & GetNextSerial(suffixSource)
        Dim nextDoted = nextNum
        ' The hyphen is added only when the result really starts with the parent; otherwise both
        ' forms are equal.
        If parent <> "" AndAlso nextNum.StartsWith(parent, StringComparison.Ordinal) Then
            nextDoted = parent & "-" & nextNum.Substring(parent.Length)
        End If
        Return New Result With {.TreeNum = nextNum, .TreeNumDoted = nextDoted}
    End Function

    ''' <summary>يختار أطول رقم حساب موجود يبدأ به الرقم المدخل ليكون الأب.</summary>
    Public Shared Function LongestPrefixParent(typedNumber As String, existingNumbers As IEnumerable(Of String)) As String
        Dim typed = (If(typedNumber, "")).Trim()
        If typed = "" OrElse existingNumbers Is Nothing Then Return ""
        Dim best = ""
        For Each candidate As String In existingNumbers
            candidate = (If(candidate Is Nothing, "", candidate.Trim()))
            ' The candidate must be strictly shorter, so a number is never its own parent:
            ' existing {"1","12","123"} with typed "1234" gives "123", and typed "123" gives "12".
            ' No match gives "".
            If candidate <> "" AndAlso candidate.Length < typed.Length AndAlso typed.StartsWith(candidate, StringComparison.Ordinal) AndAlso candidate.Length > best.Length Then
                best = candidate
            End If
        Next
        Return best
    End Function

    ''' <summary>
    ''' Adds one to the digits of the string while keeping its width and skipping non-digit
    ''' characters: "129" becomes "130" and "0099" becomes "0100". Blank input returns "".
    ''' </summary>
    Public Shared Function GetNextSerial(serial As String) As String
        If (If(serial, "")).Trim() = "" Then Return ""
        Dim chars = serial.ToCharArray()
        For i As Integer = chars.Length - 1 To 0 Step -1
            Dim c = chars(i)
            If Char.IsDigit(c) Then
                ' A 9 rolls over to 0 and the carry moves to the next digit on the left.
                If c = "9"c Then chars(i) = "0"c
                If c <> "9"c Then
                    chars(i) = ChrW(AscW(c) + 1)
                    Return New String(chars)
                End If
            End If
        Next
        ' Reached only when no digit could absorb the carry, for example "99" becomes "100".
        Return "1" & New String(chars)
    End Function

    ''' <summary>
    ''' توليد رقم الحساب التالي داخل نفس transaction الحفظ.
    ''' المنطق يعتمد الرقم الأخير تحت الأب ويتحرك للأعلى حتى يجد رقماً غير مستخدم.
    ''' </summary>
    Public Shared Function ComputeNextFreeNumber(connection As SqlConnection,
                                                 transaction As SqlTransaction,
                                                 parentID As Long,
                                                 parentNum As String) As Result
        Dim parent = (If(parentNum, "")).Trim()
        ' For roots, the batch takes the largest all-digit root number and uses no padding. For
        ' children, it takes the text after the parent prefix, keeps all-digit suffixes only, and
        ' records the largest value and the longest length as the padding width. Example: children
        ' "1201" and "1209" under "12" give suffix 9 and width 2, so the candidate is "1210". The
        ' existence loop searches the whole table, not just siblings, stepping up to 5000 times.
        ' @maxLen comes from the column's byte length halved for nvarchar, with 4000 for max and
        ' 50 if the column is not found.
        Const sql As String = "SET NOCOUNT ON; " &
            "DECLARE @suffix decimal(38,0), @width int; " &
            "IF @ParentID = 0 " &
            "BEGIN " &
            "    SELECT @suffix = MAX(TRY_CAST(LTRIM(RTRIM(TreeNum)) AS decimal(38,0))) FROM dbo.TblTree " &
            "    WHERE TreeParentID = 0 AND LTRIM(RTRIM(TreeNum)) NOT LIKE N'%[^0-9]%'; " &
            "SET @width = 0; " &
            "END " &
            "ELSE " &
            "BEGIN " &
            "    ;WITH ChildSuffix AS (" &
            "        SELECT suffix = CASE WHEN @ParentNum <> N'' AND LEN(LTRIM(RTRIM(TreeNum))) > LEN(@ParentNum) " &
            "                                  AND LEFT(LTRIM(RTRIM(TreeNum)), LEN(@ParentNum)) = @ParentNum " &
            "                             THEN SUBSTRING(LTRIM(RTRIM(TreeNum)), LEN(@ParentNum) + 1, 4000) END " &
            "        FROM dbo.TblTree WHERE TreeParentID = @ParentID " &
            "    ) " &
            "    SELECT @suffix = MAX(TRY_CAST(suffix AS decimal(38,0))), " &
            "           @width = MAX(CASE WHEN suffix NOT LIKE N'%[^0-9]%' THEN LEN(suffix) END) " &
            "    FROM ChildSuffix WHERE suffix IS NOT NULL AND suffix NOT LIKE N'%[^0-9]%'; " &
            "END " &
            "IF @suffix IS NULL SET @suffix = 0; IF @width IS NULL SET @width = 1; " &
            "IF @suffix >= 99999999999999999999999999999999999999 THROW 50001, N'استنفدت الأرقام المتاحة تحت هذا الحساب الأب.', 1; " &
            "DECLARE @nextText nvarchar(100), @candidate nvarchar(200), @guard int = 0, @maxLen int; " &
            "SELECT @maxLen = CASE WHEN max_length = -1 THEN 4000 ELSE max_length / 2 END FROM sys.columns WHERE object_id = OBJECT_ID(N'dbo.TblTree') AND name = N'TreeNum'; " &
            "IF @maxLen IS NULL SET @maxLen = 50; " &
            "SET @nextText = CONVERT(nvarchar(100), @suffix + 1); " &
            "IF @ParentID <> 0 AND @width > 0 AND LEN(@nextText) < @width SET @nextText = RIGHT(REPLICATE(N'0', @width) + @nextText, @width); " &
            "SET @candidate = CASE WHEN @ParentID = 0 THEN @nextText ELSE @ParentNum + @nextText END; " &
            "WHILE EXISTS (SELECT 1 FROM dbo.TblTree WHERE LTRIM(RTRIM(TreeNum)) = @candidate) " &
            "BEGIN " &
            "    SET @guard = @guard + 1; " &
            "    IF @guard > 5000 THROW 50001, N'تعذر إيجاد رقم حساب متاح تحت هذا الحساب الأب.', 1; " &
            "    SET @suffix = @suffix + 1; " &
            "    SET @nextText = CONVERT(nvarchar(100), @suffix); " &
            "    IF @ParentID <> 0 AND @width > 0 AND LEN(@nextText) < @width SET @nextText = RIGHT(REPLICATE(N'0', @width) + @nextText, @width); " &
            "    SET @candidate = CASE WHEN @ParentID = 0 THEN @nextText ELSE @ParentNum + @nextText END; " &
            "    IF LEN(@candidate) > @maxLen THROW 50001, N'طول رقم الحساب الجديد تجاوز الحد المسموح في قاعدة البيانات.', 1; " &
            "END " &
            "SELECT @candidate AS NextTreeNum;"

        Using command As New SqlCommand(sql, connection, transaction)
            ' Parameters are typed; @ParentNum is declared at 100 characters, matching the
            ' nvarchar(100) work variables in the batch.
            command.Parameters.Add("@ParentID", SqlDbType.BigInt).Value = parentID
            command.Parameters.Add("@ParentNum", SqlDbType.NVarChar, 100).Value =
                parent
            command.CommandTimeout = 60
            ' Any THROW in the batch reaches the caller as a SqlException; only the final SELECT
            ' value arrives here.
            Dim scalar = command.ExecuteScalar()
            Dim nextNumber = If(scalar Is Nothing OrElse scalar Is DBNull.Value,
                                "",
                                Convert.ToString(scalar, CultureInfo.InvariantCulture).Trim())
            ' An empty or null result is turned into an exception, so callers never receive a
            ' blank number.
            If nextNumber = "" Then Throw New InvalidOperationException("تعذر توليد رقم الحساب التالي.")
            Dim nextDoted = nextNumber
            ' Same hyphen rule as Compute, applied only for non-root parents with a non-empty
            ' number.
            If parentID <> 0 AndAlso parent <> "" AndAlso nextNumber.StartsWith(parent, StringComparison.Ordinal) Then
                nextDoted = parent & "-" & nextNumber.Substring(parent.Length)
            End If
            Return New Result With {.TreeNum = nextNumber, .TreeNumDoted = nextDoted}
        End Using
    End Function

    ''' <summary>
    ''' اقتراح بديل عند تعارض الرقم المدخل. يعتمد دائماً على connectionString
    ''' واتصال مستقل قصير العمر حتى لا يتغير connectionState للاتصال الذي تستخدمه
    ''' واجهة إدخال الحساب أثناء عرض الرسائل.
    ''' </summary>
    Public Shared Function NextFreeNumberFrom(connectionString As String, fromNumber As String) As String
        Dim startValue As Decimal
        ' Only plain integers greater than zero are accepted, with optional surrounding spaces and
        ' sign under NumberStyles.Integer; anything else returns "" without touching the database.
        If Not Decimal.TryParse((If(fromNumber, "")).Trim(),
                                Globalization.NumberStyles.Integer,
                                CultureInfo.InvariantCulture,
                                startValue) OrElse startValue <= 0 Then
            Return ""
        End If
        Try
            Using connection As New SqlClient.SqlConnection(connectionString)
                connection.Open()
                ' Compares numerically and ignores rows with Del = 1, so a stored "0012" blocks
                ' 12. Hitting the 1000-step guard or the decimal(38,0) ceiling runs RETURN before
                ' the SELECT, which makes the scalar Nothing and the result "". The value is
                ' returned without leading zeros.
                Using command As New SqlClient.SqlCommand(
                    "SET NOCOUNT ON; " &
                    "DECLARE @value decimal(38,0) = @StartValue; " &
                    "DECLARE @guard int = 0; " &
                    "WHILE EXISTS (SELECT 1 FROM dbo.TblTree WHERE ISNULL(Del,0) <> 1 AND TRY_CAST(LTRIM(RTRIM(TreeNum)) AS decimal(38,0)) = @value) " &
                    "BEGIN " &
                    "    SET @guard = @guard + 1; " &
                    "IF @guard > 1000 RETURN; " &
                    "    IF @value >= 99999999999999999999999999999999999999 RETURN; " &
                    "    SET @value = @value + 1; " &
                    "END " &
                    "SELECT CONVERT(nvarchar(100), @value);", connection)
                    command.Parameters.Add("@StartValue", SqlDbType.Decimal).Value = startValue
                    ' Precision 38 and scale 0 match the decimal(38,0) variable, so whole numbers
                    ' up to 38 digits pass through unchanged.
                    command.Parameters("@StartValue").Precision = 38
                    command.Parameters("@StartValue").Scale = 0
                    Dim scalar = command.ExecuteScalar()
                    Return If(scalar Is Nothing OrElse scalar Is DBNull.Value,
                                "",
                                Convert.ToString(scalar, CultureInfo.InvariantCulture).Trim())
                End Using
            End Using
        Catch
            ' Any connection or SQL failure is reported the same way as having no suggestion: an
            ' empty string.
            Return ""
        End Try
    End Function
End Class
