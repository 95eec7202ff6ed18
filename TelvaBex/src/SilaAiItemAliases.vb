Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' ذاكرة أسماء الأصناف: كل صنف طابقناه مرة نحفظ «كيف كتبه الشخص على ورقه» حتى مع
''' غلطات الإملاء، فلو كتبه مرة ثانية نطابقه مباشرة بلا تخمين.
''' على خلفية TblTelegramUserPreference (user_no=0 لكل الشركة) بمفتاح مهشّم لتفادي مشاكل 900 بايت.
''' </summary>
Public NotInheritable Class SilaAiItemAliases
  Friend Const KeyPrefix As String = "itemalias_"

  Private Sub New()
  End Sub

  ''' <summary>
  ''' Spellings that look the same share one key, because Arabic letter forms and digits are
  ''' normalized and case and whitespace runs are folded. The SHA-1 hex keeps every key at 50
  ''' characters (10 prefix plus 40 hex), within the 160-character parameter, however long the text
  ''' is.
  ''' </summary>
  Friend Shared Function KeyOf(paperText As String) As String
    Dim canonical As String = VelratoCanonicalTerms.NormalizeDigitsToWestern(VelratoCanonicalTerms.NormalizeArabic(If(paperText, ""))).Trim().ToLowerInvariant()
    canonical = System.Text.RegularExpressions.Regex.Replace(canonical, "\s+", " ")
    ' Text shorter than two characters after normalization gets an empty key, which Lookup and
    ' Learn treat as nothing to look up or store.
    If canonical.Length < 2 Then Return ""
    Using sha As SHA1 = SHA1.Create()
      Return KeyPrefix & String.Concat(sha.ComputeHash(Encoding.UTF8.GetBytes(canonical)).Select(Function(b As Byte) b.ToString("x2", CultureInfo.InvariantCulture)))
    End Using
  End Function

  ''' <summary>يعيد itemid المحفوظ للاسم كما هو مكتوب، أو 0 لو ما عرفنا هذا الاسم قبل.</summary>
  Public Shared Function Lookup(paperText As String) As Integer
    Dim key As String = KeyOf(paperText)
    If key = "" Then Return 0
    Try
      Dim dt As DataTable = SilaSqlExecutor.ExecuteLookup(
        "IF OBJECT_ID(N'dbo.TblTelegramUserPreference',N'U') IS NULL " &
        "SELECT CAST(N'' AS nvarchar(800)) AS PrefValue WHERE 1=0 ELSE " &
        "SELECT TOP(1) PrefValue FROM dbo.TblTelegramUserPreference WHERE UserNo=0 AND PrefKey=@k AND ISNULL(Del,0)=0",
        New SqlClient.SqlParameter() {New SqlClient.SqlParameter("@k", SqlDbType.NVarChar, 160) With {.Value = key}}, Nothing)
      ' A missing table returns the empty stub result, so it also ends here as 0.
      If dt.Rows.Count = 0 Then Return 0
      Dim raw As String = Convert.ToString(dt.Rows(0)("PrefValue"), CultureInfo.InvariantCulture)
      ' The stored value is "itemId|paper text". Only the id before the first bar is read, and an
      ' unparseable id gives 0.
      Dim parts() As String = raw.Split("|"c)
      Dim id As Integer
      Return If(Integer.TryParse(parts(0), NumberStyles.Integer, CultureInfo.InvariantCulture, id), id, 0)
    Catch
      ' Any database error is reported as unknown (0) and is never thrown.
      Return 0
    End Try
  End Function

  ''' <summary>يحفظ كيف كتب شخص اسمًا على ورقه → الصنف الصحيح. يتجاهل لو لم يعرف الصنف أو كان
  ''' الاسم عينه (حينها ما في ما نتعلمه).</summary>
  Public Shared Sub Learn(actorUserNo As Long, paperText As String, itemId As Long, itemName As String)
    If itemId <= 0 OrElse String.IsNullOrWhiteSpace(paperText) Then Return
    ' If the paper text is the item's own name, there is nothing to learn.
    If String.Equals(VelratoCanonicalTerms.NormalizeArabic(paperText).Trim(), VelratoCanonicalTerms.NormalizeArabic(If(itemName, "")).Trim(), StringComparison.OrdinalIgnoreCase) Then Return
    Dim key As String = KeyOf(paperText)
    If key = "" Then Return
    Try
      ' A failed save is swallowed so the caller's matching carries on.
      SilaAgentConversationStore.SaveCompanyPreference(CInt(actorUserNo), key, itemId.ToString(CultureInfo.InvariantCulture) & "|" & SilaAgentText.Truncate(paperText.Trim(), 200))
    Catch
    End Try
  End Sub
End Class
