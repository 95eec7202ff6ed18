' Builds one status line for the settings screen from up to four parts: licence state, AI engine,
' number of authorised groups and today's spend against the daily limit. Each part is computed in
' its own Try block, so a failure leaves out only that part; a failed licence check is shown as
' unlicensed. The two database parts tolerate a missing column or table, so they work on databases
' that have not been updated yet.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' ملخّص حالة سيلا AI لعرضه في شاشة الإعدادات (للتحقق من المفاتيح وصلاحيات
''' المجموعات والاستهلاك دون استعلامات SQL يدوية). للقراءة فقط.
''' </summary>
Public NotInheritable Class VelratoAiSettingsStatus

    Private Sub New()
    End Sub

    Public Shared Function BuildLine() As String
        Dim parts As New List(Of String)

        ' Starts as False so that an exception from the licence check falls through to the
        ' "unlicensed" text.
        Dim licensed As Boolean = False
        Try
            licensed = VelratoModuleAccessService.HasVelratoAiLicence()
        Catch
            licensed = False
        End Try
        parts.Add(If(licensed, "الترخيص: مرخّص", "الترخيص: غير مرخّص (ميزة «الذكاء الاصطناعي» من مركز التفعيل)"))

        Try
            ' A non-empty company API key picks the company-key wording. Otherwise the
            ' cloud-service wording is used. A non-Claude engine is shown as the old engine.
            parts.Add(If(VelratoAiProviderSettings.UsesClaudeEngine,
                         If(VelratoAiProviderSettings.CompanyApiKey() <> "", "المحرك: سيلا AI الجديد (Claude بمفتاح الشركة)",
                            "المحرك: سيلا AI الجديد (Claude عبر خدمة سيلا السحابية)"),
                         "المحرك: القديم (GLM)"))
        Catch
        End Try

        Try
            ' The column check plus EXEC keep the batch compiling where BarVelratoAi does not
            ' exist yet. In that case -1 means the database needs updating.
            Dim t As DataTable = SilaSqlExecutor.ExecuteLookup(
                "IF COL_LENGTH(N'dbo.TblSecurity', N'BarVelratoAi') IS NULL SELECT CAST(-1 AS int) AS Groups" & vbCrLf &
                "ELSE EXEC(N'SELECT COUNT(*) AS Groups FROM dbo.TblSecurity WHERE ISNULL(BarVelratoAi,0)<>0')",
                New SqlParameter() {}, Nothing)
            ' An empty result is treated as -1, the same as a missing column, so it also reports
            ' that the database needs updating.
            Dim cnt As Integer = If(t.Rows.Count > 0, Convert.ToInt32(t.Rows(0)!Groups, CultureInfo.InvariantCulture), -1)
            parts.Add(If(cnt < 0,
                         "صلاحية «سيلا AI»: تحتاج تحديث قاعدة البيانات",
                         "المجموعات المخولة: " & cnt.ToString(CultureInfo.InvariantCulture)))
        Catch
        End Try

        Try
            Dim clientId As String = SilaAiQuotaService.ResolveClientId()
            ' A missing usage table leaves @cost at 0. A missing settings table or client row
            ' leaves @limit NULL, so the query always returns exactly one row.
            Dim t As DataTable = SilaSqlExecutor.ExecuteLookup(
                "DECLARE @cost decimal(18,6) = 0, @limit decimal(18,6) = NULL;" & vbCrLf &
                "IF OBJECT_ID(N'dbo.VelratoAiClientDailyUsage', N'U') IS NOT NULL" & vbCrLf &
                "    EXEC sys.sp_executesql N'SELECT @c = ISNULL(SUM(TotalCostUsd),0) FROM dbo.VelratoAiClientDailyUsage WHERE ClientID = @id AND UsageDate = CAST(GETDATE() AS date)'," & vbCrLf &
                "        N'@id nvarchar(200), @c decimal(18,6) OUTPUT', @id = @client, @c = @cost OUTPUT;" & vbCrLf &
                "IF OBJECT_ID(N'dbo.VelratoAiClientQuotaSettings', N'U') IS NOT NULL" & vbCrLf &
                "    EXEC sys.sp_executesql N'SELECT @l = DailyUsdLimit FROM dbo.VelratoAiClientQuotaSettings WHERE ClientID = @id'," & vbCrLf &
                "        N'@id nvarchar(200), @l decimal(18,6) OUTPUT', @id = @client, @l = @limit OUTPUT;" & vbCrLf &
                "SELECT @cost AS Cost, @limit AS DailyLimit;",
                New SqlParameter() {New SqlParameter("@client", SqlDbType.NVarChar, 200) With {.Value = clientId}}, Nothing)
            If t.Rows.Count > 0 Then
                Dim cost As Decimal = Convert.ToDecimal(t.Rows(0)!Cost, CultureInfo.InvariantCulture)
                ' A NULL limit falls back to 0.5. For example, a cost of 0.1234 with no settings
                ' row prints "0.12 من 0.50".
                Dim limit As Decimal = If(IsDBNull(t.Rows(0)!DailyLimit), 0.5D, Convert.ToDecimal(t.Rows(0)!DailyLimit, CultureInfo.InvariantCulture))
                parts.Add("استهلاك اليوم: " & cost.ToString("0.00", CultureInfo.InvariantCulture) &
                          " من " & limit.ToString("0.00", CultureInfo.InvariantCulture) & " دولار")
            End If
        Catch
        End Try

        ' The licence text is always added, so the result is never empty even if every later part
        ' fails.
        Return String.Join("  ·  ", parts)
    End Function
End Class
