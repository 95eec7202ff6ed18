' Runs a read-only accounting audit over a period as an agent tool. Tool builds the argument
' schema from the shared period properties plus a price-jump threshold and an output format, and
' routes calls to Run. Run checks access, resolves the two period dates and the threshold, and
' assembles a list of titled SQL checks. The two cost-based checks are added only when the user
' may see cost. Every check runs in turn on one shared connection with the same parameters, its
' rows are merged into a five-column table, and its count or error goes into a notes buffer that
' becomes the narration passed to SilaAiAnalytics.DeliverTable.
Imports System.Globalization
Imports System.Text
Imports Newtonsoft.Json.Linq

Public NotInheritable Class SilaAiAudit
  Private Sub New()
  End Sub

  ''' <summary>
  ''' The required-property array is empty, so every argument is optional; the handler wraps the
  ''' synchronous Run in an already completed Task.
  ''' </summary>
  Public Shared Function Tool() As SilaAgentTool
    Dim props As New List(Of JProperty)(SilaAgentText.PeriodProps())
    ' The default of 20 named in this description is applied in Run, not by the schema.
    props.Add(SilaAgentText.Prop("price_jump_percent", "number", "قفزة سعر الشراء التي تُعد ملاحظة (افتراضيًا 20).", Nothing))
    props.Add(SilaAgentText.Prop("format", "string", "text (الافتراضي) أو pdf أو xlsx أو both.", New String() {"text", "pdf", "xlsx", "both"}))
    Return New SilaAgentTool With {
      .Name = "audit",
      .Description = "تدقيق المحاسب لفترة (قراءة فقط): حسابات رصيدها عكس طبيعتها، قيود غير متوازنة، " &
        "مستندات معلّقة لم تُعتمد، مستندات مكررة محتملة (الطرف والمبلغ في أيام متقاربة)، قفزة سعر " &
        "شراء عن الشراء السابق، بيع تحت التكلفة، أصناف رصيدها سالب. لخّص للمستخدم بندًا بندًا بما يجب أن يفعله، وللمطابقات الأعمق استعمل accounting_analysis.",
      .Schema = SilaAgentText.ObjectSchema(props, New String() {}),
      .Handler = Function(ctx, args) Task.FromResult(Run(ctx, args))
    }
  End Function

  ''' <summary>
  ''' Access needs the licensed Accounting scope, and any exception from that scope check counts as
  ''' denied. The first permission key present in the catalog then decides on its own; if neither
  ''' key exists, only group number 1 is let through.
  ''' </summary>
  Private Shared Function Allowed(ctx As SilaAgentToolContext) As Boolean
    Try
      If Not VelratoModuleAccessService.ScopeAvailable("Accounting") Then Return False
    Catch
      Return False
    End Try
    ' The ".access" key is tried first, and once a key is found its answer is final, even when it
    ' denies.
    For Each key As String In New String() {"accounting.trialbalance.access", "accounting.trialbalance"}
      If SilaPermissionCatalog.Find(key) IsNot Nothing Then Return SilaAiAccess.Can(ctx.Session, key)
    Next
    Return ctx.Session.GroupNo = 1
  End Function

  Private Shared Function Run(ctx As SilaAgentToolContext, args As JObject) As SilaAgentToolResult
    If Not Allowed(ctx) Then Return SilaAgentToolResult.Fail("التدقيق يحتاج صلاحية «ميزان المراجعة» وترخيص «الحسابات».")
    Dim d1, d2 As Date
    ' The period defaults to "this_month" when none is given; d1 and d2 are filled by reference
    ' and bound to @from and @to below.
    SilaAgentText.PeriodDates(SilaAgentText.ResolvePeriod(args, "this_month"), d1, d2, True)
    Dim jump As Decimal = SilaAiTools.DecimalArg(args, "price_jump_percent")
    ' Any threshold of zero or below falls back to 20, so a zero threshold cannot be requested.
    If jump <= 0D Then jump = 20D

    ' This flag controls both the two extra checks added below and the note written after the loop
    ' when they are skipped.
    Dim canCost As Boolean = SilaPermissionService.CanViewCostAndProfit(ctx.LogContext)
    Dim invSheet As String = SilaPermissionService.BuildCurrentSheetPermissionCondition("s.SheetID", ctx.LogContext, "")
    Dim invOwner As String = SilaPermissionService.BuildCurrentInvoiceOwnerCondition("f.SaveUser", "f.FatoraType", ctx.LogContext)
    ' Each non-empty condition is wrapped in parentheses and prefixed with AND so it can be
    ' appended straight after an existing WHERE clause; an empty one adds nothing. For example, a
    ' sheet condition X and an empty owner condition give " AND (X)". The text uses the aliases s
    ' and f, so only queries that use those aliases can append it.
    Dim invScope As String = (If(invSheet <> "", " AND (" & invSheet & ")", "") & If(invOwner <> "", " AND (" & invOwner & ")", ""))
    ' نفس القيود على سندات القبض/الدفع (نوع المستند 0): ملكية المدخِل + صلاحية الباب.
    Dim esalOwner As String = SilaPermissionService.BuildCurrentInvoiceOwnerCondition("e.SaveUser", "0", ctx.LogContext)
    ' The sheet condition is reused here because it is built on s.SheetID, and the receipt branch
    ' of the duplicate check also aliases TblSheet as s.
    Dim esalScope As String = (If(invSheet <> "", " AND (" & invSheet & ")", "") & If(esalOwner <> "", " AND (" & esalOwner & ")", ""))

    ' (العنوان، الاستعلام)
    Dim checks As New List(Of KeyValuePair(Of String, String))() From {
      New KeyValuePair(Of String, String)("حساب رصيده عكس طبيعته",
        "SELECT TOP (60) N'' Ref, t.TreeNum + N' ' + t.TreeName Subject, b.Bal Amount, " &
        "CASE WHEN ISNULL(t.IsMa,0)=1 THEN N'حساب مدين الطبيعة رصيده دائن' ELSE N'حساب دائن الطبيعة رصيده مدين' END Detail " &
        "FROM dbo.TblTree t " &
        "CROSS APPLY (SELECT ISNULL(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)),0) Bal FROM dbo.TblQaid q " &
        "JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID WHERE q.TreeID=t.TreeID AND ISNULL(q.Del,0)<>1 " &
        "AND ISNULL(q.DocumentWait,0)<>1 AND n.DocumentDate<=@to) b " &
        "WHERE ISNULL(t.Del,0)=0 AND ((ISNULL(t.IsMa,0)=1 AND ISNULL(t.IsDa,0)=0 AND b.Bal<-0.01) " &
        "OR (ISNULL(t.IsDa,0)=1 AND ISNULL(t.IsMa,0)=0 AND b.Bal>0.01)) " &
        "ORDER BY ABS(b.Bal) DESC"),
      New KeyValuePair(Of String, String)("قيد غير متوازن",
        "SELECT TOP (60) CONVERT(nvarchar(30),n.DocumentNo) Ref, ISNULL(n.QaidNote,N'') Subject, " &
        "SUM(ISNULL(q.ma,0))-SUM(ISNULL(q.da,0)) Amount, N'الفرق بين المدين والدائن' Detail " &
        "FROM dbo.TblQaidNo n JOIN dbo.TblQaid q ON q.QaidID=n.QaidID AND ISNULL(q.Del,0)<>1 " &
        "WHERE ISNULL(n.Del,0)<>1 AND n.DocumentDate BETWEEN @from AND @to GROUP BY n.QaidID,n.DocumentNo,n.QaidNote " &
        "HAVING ABS(SUM(ISNULL(q.ma,0))-SUM(ISNULL(q.da,0)))>0.01"),
      New KeyValuePair(Of String, String)("مستند معلّق لم يُعتمد",
        "SELECT TOP (60) s.SheetName + N' ' + CONVERT(nvarchar(30),f.DocumentNo) Ref, ISNULL(t.TreeName,N'') Subject, " &
        "ISNULL(f.FatoraAlsafy,0) Amount, CONVERT(char(10),f.DocumentDate,126) Detail " &
        "FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
        "LEFT JOIN dbo.TblTree t ON t.TreeID=f.TreeID WHERE s.DocumentType IN (1,2,3,4,6,10,15,16) AND ISNULL(f.Del,0)<>1 " &
        "AND ISNULL(f.DocumentWait,0)=1 AND f.DocumentDate BETWEEN @from AND @to" & invScope & " ORDER BY f.DocumentDate"),
      New KeyValuePair(Of String, String)("مستند مكرر محتمل",
        "SELECT TOP (60) s.SheetName + N' ' + CONVERT(nvarchar(30),f.DocumentNo) + N' و' + CONVERT(nvarchar(30),g.DocumentNo) Ref, " &
        "ISNULL(t.TreeName,N'') Subject, f.FatoraAlsafy Amount, " &
        "N'الطرف والمبلغ نفساهما خلال ' + CONVERT(nvarchar(10),ABS(DATEDIFF(day,f.DocumentDate,g.DocumentDate))) + N' يوم' Detail " &
        "FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
        "JOIN dbo.TblFatora g ON g.DocumentType=f.DocumentType AND g.TreeID=f.TreeID AND g.FatoraID>f.FatoraID " &
        "AND ABS(ISNULL(g.FatoraAlsafy,0)-ISNULL(f.FatoraAlsafy,0))<0.01 " &
        "AND ABS(DATEDIFF(day,f.DocumentDate,g.DocumentDate))<=3 AND ISNULL(g.Del,0)<>1 " &
        "LEFT JOIN dbo.TblTree t ON t.TreeID=f.TreeID " &
        "WHERE s.DocumentType IN (1,2) AND f.TreeID>0 AND ISNULL(f.FatoraAlsafy,0)>0 AND ISNULL(f.Del,0)<>1 " &
        "AND ISNULL(f.DocumentWait,0)<>1 AND f.DocumentDate BETWEEN @from AND @to" & invScope &
        " UNION ALL " &
        "SELECT TOP (60) s.SheetName + N' ' + CONVERT(nvarchar(30),e.DocumentNo) + N' و' + CONVERT(nvarchar(30),x.DocumentNo), " &
        "ISNULL(t.TreeName,N''), e.EsalAlQema, " &
        "N'الطرف والمبلغ نفساهما خلال ' + CONVERT(nvarchar(10),ABS(DATEDIFF(day,e.DocumentDate,x.DocumentDate))) + N' يوم' " &
        "FROM dbo.TblEsal e JOIN dbo.TblSheet s ON s.SheetID=e.DocumentType " &
        "JOIN dbo.TblEsal x ON x.DocumentType=e.DocumentType AND x.EsalID>e.EsalID AND ISNULL(x.Del,0)<>1 " &
        "AND (CASE s.DocumentType WHEN 8 THEN x.TreeID_da ELSE x.TreeID_ma END)=(CASE s.DocumentType WHEN 8 THEN e.TreeID_da ELSE e.TreeID_ma END) " &
        "AND ABS(ISNULL(x.EsalAlQema,0)-ISNULL(e.EsalAlQema,0))<0.01 " &
        "AND ABS(DATEDIFF(day,e.DocumentDate,x.DocumentDate))<=3 " &
        "LEFT JOIN dbo.TblTree t ON t.TreeID=(CASE s.DocumentType WHEN 8 THEN e.TreeID_da ELSE e.TreeID_ma END) " &
        "WHERE s.DocumentType IN (8,9) AND ISNULL(e.Del,0)<>1 AND ISNULL(e.EsalAlQema,0)>0 " &
        "AND e.DocumentDate BETWEEN @from AND @to" & esalScope),
      New KeyValuePair(Of String, String)("أصناف رصيدها سالب",
        "SELECT TOP (60) N'' Ref, i.ItemName + N' — ' + ISNULL(st.StoreName,N'') Subject, si.StoreMelsavel Amount, " &
        "N'الرصيد بالوحدة الأساسية' Detail FROM dbo.TblStoreItem si JOIN dbo.TblItem i ON i.ItemID=si.ItemID " &
        "LEFT JOIN dbo.TblStore st ON st.StoreID=si.StoreID WHERE si.StoreMelsavel<0 AND ISNULL(i.Del,0)=0 " &
        "AND ISNULL(i.ItemType,N'')<>N'1' ORDER BY si.StoreMelsavel")
    }
    ' The price-jump query runs LAG over every purchase line up to @to for each item, ordered by
    ' date and then FatoraID, so the previous price may come from before @from; the period filter
    ' is applied only after the window. A CurrSarf of 0 counts as 1, and NULLIF on Kmia prevents
    ' division by zero. Example: previous unit cost 10 and current 13 give 30% above 20, so the
    ' line is listed with detail "(30.0٪)".
    If canCost Then
      ' قفزة سعر: تكلفة وحدة سطر الشراء (بعد سعر الصرف) مقابل الذي سبقه بنفس الصنف
      checks.Add(New KeyValuePair(Of String, String)("قفزة في سعر الشراء",
        "SELECT TOP (60) s.SheetName + N' ' + CONVERT(nvarchar(30),x.DocumentNo) Ref, " &
        "x.ItemName + N' — ' + ISNULL(t.TreeName,N'') Subject, x.UnitCost Amount, " &
        "N'السابق ' + CONVERT(nvarchar(30),CAST(x.PrevCost AS decimal(18,3))) + N' (' + " &
        "CONVERT(nvarchar(30),CAST((x.UnitCost-x.PrevCost)/x.PrevCost*100 AS decimal(9,1))) + N'٪)' Detail " &
        "FROM (SELECT f.DocumentType, f.DocumentNo, f.DocumentDate, f.TreeID, h.ItemName, " &
        "ISNULL(h.[Sum],0)*ISNULL(NULLIF(f.CurrSarf,0),1)/NULLIF(h.Kmia,0) UnitCost, " &
        "LAG(ISNULL(h.[Sum],0)*ISNULL(NULLIF(f.CurrSarf,0),1)/NULLIF(h.Kmia,0)) OVER (PARTITION BY h.ItemID ORDER BY f.DocumentDate, f.FatoraID) PrevCost " &
        "FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
        "JOIN dbo.TblFatoraHaraka h ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType " &
        "WHERE s.DocumentType=2 AND ISNULL(h.Kmia,0)>0 AND ISNULL(f.Del,0)<>1 AND ISNULL(f.DocumentWait,0)<>1 AND f.DocumentDate<=@to" & invScope &
        ") x JOIN dbo.TblSheet s ON s.SheetID=x.DocumentType LEFT JOIN dbo.TblTree t ON t.TreeID=x.TreeID " &
        "WHERE x.DocumentDate BETWEEN @from AND @to AND x.PrevCost>0 AND ABS(x.UnitCost-x.PrevCost)/x.PrevCost*100>@jump ORDER BY ABS(x.UnitCost-x.PrevCost)/x.PrevCost DESC"))
      ' بيع تحت التكلفة: قيمة السطر (بعد سعر الصرف) < الكمية × تكلفة الوحدة (ItemCost)
      checks.Add(New KeyValuePair(Of String, String)("بيع تحت التكلفة",
        "SELECT TOP (60) s.SheetName + N' ' + CONVERT(nvarchar(30),f.DocumentNo) Ref, h.ItemName Subject, " &
        "ISNULL(h.[Sum],0)*ISNULL(NULLIF(f.CurrSarf,0),1) Amount, " &
        "N'التكلفة ' + CONVERT(nvarchar(30),CAST(ISNULL(h.Kmia,0)*ISNULL(h.ItemCost,0) AS decimal(18,3))) Detail " &
        "FROM dbo.TblFatora f JOIN dbo.TblSheet s ON s.SheetID=f.DocumentType " &
        "JOIN dbo.TblFatoraHaraka h ON h.FatoraID=f.FatoraID AND h.DocumentType=f.DocumentType " &
        "WHERE s.DocumentType=1 AND ISNULL(h.Kmia,0)>0 AND ISNULL(h.ItemCost,0)>0 AND ISNULL(f.Del,0)<>1 " &
        "AND ISNULL(f.DocumentWait,0)<>1 AND f.DocumentDate BETWEEN @from AND @to" & invScope &
        " AND ISNULL(h.[Sum],0)*ISNULL(NULLIF(f.CurrSarf,0),1) < ISNULL(h.Kmia,0)*ISNULL(h.ItemCost,0)*0.999 ORDER BY f.DocumentDate"))
    End If

    ' Every query returns Ref, Subject, Amount and Detail in that order, and the loop reads them
    ' by position 0–3 into the last four columns here.
    Dim rows As New DataTable()
    rows.Columns.Add("البند", GetType(String))
    rows.Columns.Add("المستند", GetType(String))
    rows.Columns.Add("الحساب أو الصنف", GetType(String))
    rows.Columns.Add("القيمة", GetType(Decimal))
    rows.Columns.Add("التفصيل", GetType(String))
    Dim notes As New StringBuilder()

    ' One connection serves all checks, which run one after another.
    Using c As New SqlClient.SqlConnection(ctx.ConnectionString)
      c.Open()
      For Each chk As KeyValuePair(Of String, String) In checks
        Dim dt As New DataTable()
        Try
          ' READ COMMITTED with a 3-second lock timeout makes a blocked read fail quickly instead
          ' of waiting; a check that still runs long is cut at 45 seconds.
          Using cmd As New SqlClient.SqlCommand("SET TRANSACTION ISOLATION LEVEL READ COMMITTED; SET LOCK_TIMEOUT 3000; " & chk.Value, c)
            cmd.CommandTimeout = 45
            ' All three parameters are added to every command, including checks that never use
            ' @jump.
            cmd.Parameters.Add("@from", SqlDbType.Date).Value = d1.Date
            cmd.Parameters.Add("@to", SqlDbType.Date).Value = d2.Date
            cmd.Parameters.Add("@jump", SqlDbType.Decimal).Value = jump
            Using da As New SqlClient.SqlDataAdapter(cmd)
              da.Fill(dt)
            End Using
          End Using
        Catch ex As Exception
          ' A failed check is reported in the notes with its message cut to 120 characters and is
          ' then skipped, so the report can still hold results from the other checks.
          notes.AppendLine("- " & chk.Key & ": تعذر الفحص (" & SilaAgentText.Truncate(ex.Message, 120) & ")")
          Continue For
        End Try
        ' Each query is capped with TOP (60), so a count of 60 or more is marked "+" to show rows
        ' may be missing. The duplicate check joins two capped selects with UNION ALL and can
        ' return up to 120 rows.
        notes.AppendLine("- " & chk.Key & ": " & dt.Rows.Count.ToString(CultureInfo.InvariantCulture) & If(dt.Rows.Count >= 60, "+", ""))
        For Each drw As DataRow In dt.Rows
          ' A null amount becomes 0, and other amounts are rounded to three decimals; the
          ' remaining values are converted to text with the invariant culture.
          rows.Rows.Add(chk.Key, Convert.ToString(drw(0), CultureInfo.InvariantCulture), Convert.ToString(drw(1), CultureInfo.InvariantCulture),
                        If(IsDBNull(drw(2)), 0D, Decimal.Round(Convert.ToDecimal(drw(2), CultureInfo.InvariantCulture), 3)),
                        Convert.ToString(drw(3), CultureInfo.InvariantCulture))
        Next
      Next
    End Using
    ' The skipped cost checks are noted so the narration does not suggest they found nothing.
    If Not canCost Then notes.AppendLine("- (فحصا سعر الشراء والبيع تحت التكلفة لم يُجريا: يحتاجان صلاحية رؤية التكلفة.)")

    ' Both dates use an invariant ISO format, so the label does not depend on the server culture.
    Dim label As String = d1.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & " إلى " & d2.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
    ' The closing instruction depends on whether any rows were found: with none, the narration
    ' says there are no findings within the user's scope; otherwise it asks for each item and its
    ' action to be explained simply.
    Dim narration As String = "ANALYSIS (تدقيق " & label & "):" & vbLf & notes.ToString().TrimEnd() & vbLf &
      If(rows.Rows.Count = 0, "لا ملاحظات في الفترة بنطاق المستخدم.", "اشرح كل بند ببساطة وما يفعله المستخدم (يراجع المستند، يعتمد المعلّق، يصحح القيد…).")
    ' The format argument is lower-cased before it is passed on, so values like "PDF" are treated
    ' the same as "pdf".
    Return SilaAiAnalytics.DeliverTable(ctx, rows, "تقرير تدقيق الحسابات", label, SilaAgentText.Str(args, "format").ToLowerInvariant(), Nothing, narration, "silaai_audit")
  End Function
End Class
