' Links accounting-tree accounts (TreeID) to party cards (TblParty) through TblPartyLink rows that
' carry a current/historical flag, a control account and a party type. One group of members
' returns SQL fragments that other queries embed to show an account's owning party. Another group
' reads links, balances and owner maps, and a third decides what the sub-ledger picker should
' offer. The remaining members create or re-link leaf accounts inside a caller's open connection
' and transaction. The shared ReadyCache records which connection strings already have both
' tables, and Active gates most display helpers on the sub-ledger setting together with that
' schema check.
Option Strict On
Option Explicit On

Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Collections.Concurrent

''' <summary>
''' خدمة الرابط الزمني بين بطاقة الجهة والحسابات التحليلية (Leaves).
''' توفّر: عرض رقم/اسم الحساب مع خلفية الجهة، اختياره عند الحاجة، القيود بغير ذلك،
''' الاختيار داخل الأستاذ المساعد، والاعتراف بالروابط التاريخية حفاظًا على السجل المالي.
''' </summary>
Public NotInheritable Class VelratoPartyLinkService

    ''' <summary>
    ''' The private constructor blocks instances, because every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Keys are whole connection strings compared ordinally, so two spellings of the same database
    ''' get separate entries. Only True is ever stored.
    ''' </summary>
    Private Shared ReadOnly ReadyCache As New ConcurrentDictionary(Of String, Boolean)(StringComparer.Ordinal)

    ''' <summary>الجداول (TblParty و TblPartyLink) موجودة في قاعدة نص الاتصال.</summary>
    ''' <remarks>تُخزَّن النتيجة الإيجابية فقط؛ النتيجة السلبية يُعاد فحصها لأن الترحيل قد يقع أثناء العمل.</remarks>
    Public Shared Function SchemaReady(cs As String) As Boolean
        ' A null or blank connection string reports not ready without touching the database or the
        ' cache.
        If String.IsNullOrWhiteSpace(cs) Then Return False
        Dim cached As Boolean
        ' A cache hit can only be True, so the extra AndAlso just guards the rule that negatives
        ' are never trusted.
        If ReadyCache.TryGetValue(cs, cached) AndAlso cached Then Return True
        Try
            Using conn As New SqlConnection(cs)
                ' OBJECT_ID with type 'U' matches user tables only, and both tables must exist for
                ' the result to be 1.
                Using cmd As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.TblParty',N'U') IS NULL OR OBJECT_ID(N'dbo.TblPartyLink',N'U') IS NULL THEN 0 ELSE 1 END", conn)
                    conn.Open()
                    Dim ready = Convert.ToInt32(cmd.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
                    ' A database still missing a table is probed again on every call until the
                    ' tables appear, after which it is answered from memory.
                    If ready Then ReadyCache(cs) = True
                    Return ready
                End Using
            End Using
        Catch
            ' Connection or query failures count as not ready and are not cached, so a later call
            ' retries.
            Return False
        End Try
    End Function

    ''' <summary>الميزة مفعّلة من زر الأستاذ المساعد، والجداول موجودة.</summary>
    Public Shared Function Active() As Boolean
        Try
            ' Activation depends on the global OBJ connection, not on any connection string passed
            ' to the callers.
            If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then Return False
            ' AndAlso skips the schema probe entirely while the sub-ledger setting is off.
            Return SilaSubLedgerDisplay.IsEnabledCached() AndAlso SchemaReady(OBJ.SQLconn.ConnectionString)
        Catch
            ' Any exception turns the feature off for this call, so the display helpers fall back
            ' to their plain output.
            Return False
        End Try
    End Function

    ''' <summary>رقم المستخدم المنفذ (UserID)؛ 0 لو تعذّر تحديده.</summary>
    Public Shared Function CurrentUserNumber() As Long
        Try
            Dim value As Long
            ' A missing user becomes an empty string and fails to parse. A value like " 42 " trims
            ' and parses to 42, while a non-numeric name yields 0.
            If Long.TryParse(If(SilaExecutionUserContext.Current.User, "").Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, value) Then Return value
        Catch
        End Try
        Return 0
    End Function

#Region "عرض الخلفية"

    ''' <summary>
    ''' تعبير SQL يُرجع اسم الجهة المالكة الحالية لحساب: أولًا الرابط الزمني (الحساب التحليلي)،
    ''' ثم العضوية المباشرة (الحساب الإجمالي: زبون/مورد). فارغ عند غياب الميزة/أي جهة.
    ''' treeIdSql تعبير SQL للمعرّف في السياق (مثل "d.TreeID").
    ''' </summary>
    Public Shared Function PartyNameSql(treeIdSql As String) As String
        ' When inactive the caller still receives a valid SQL literal and can embed the result
        ' unconditionally. treeIdSql is spliced verbatim in three places, so it must be an
        ' expression valid in the caller's query scope.
        If Not Active() Then Return "N''"
        ' Link rows get Priority 0 and direct customer or supplier membership gets Priority 1, and
        ' ties are broken by the lowest PartyID. Only Del is filtered, so historical links still
        ' name an owner. Example: a leaf that is linked to party 7 and is also party 3's
        ' CustomerTreeID resolves to party 7. With no owner the scalar subquery yields NULL.
        Return "(SELECT TOP(1) own.PartyName FROM (" &
               "SELECT pp.PartyID,pp.PartyName,0 AS Priority FROM dbo.TblPartyLink pl JOIN dbo.TblParty pp ON pp.PartyID=pl.PartyID AND pp.Del=0 WHERE pl.TreeID=" & treeIdSql & " AND pl.Del=0 " &
               "UNION ALL " &
               "SELECT pp.PartyID,pp.PartyName,1 FROM dbo.TblParty pp WHERE pp.Del=0 AND (pp.CustomerTreeID=" & treeIdSql & " OR pp.SupplierTreeID=" & treeIdSql & ")" &
               ") own ORDER BY own.Priority,own.PartyID)"
    End Function

    ''' <summary>يُرجع تعبير PartyID للحساب، أو الحساب الإجمالي (ControlTreeID) عند طلب control.</summary>
    Public Shared Function PartyIdentitySql(treeIdSql As String, control As Boolean) As String
        ' Inactive mode returns a typed zero, so comparisons such as ">0" in AccountDisplaySql
        ' stay valid.
        If Not Active() Then Return "CONVERT(bigint,0)"
        ' This uses the same owner precedence as PartyNameSql but projects the PartyID.
        Dim party = "(SELECT TOP(1) own.PartyID FROM (" &
                    "SELECT pp.PartyID,0 AS Priority FROM dbo.TblPartyLink pl JOIN dbo.TblParty pp ON pp.PartyID=pl.PartyID AND pp.Del=0 WHERE pl.TreeID=" & treeIdSql & " AND pl.Del=0 " &
                    "UNION ALL " &
                    "SELECT pp.PartyID,1 FROM dbo.TblParty pp WHERE pp.Del=0 AND (pp.CustomerTreeID=" & treeIdSql & " OR pp.SupplierTreeID=" & treeIdSql & ")" &
                    ") own ORDER BY own.Priority,own.PartyID)"
        ' Without control, the result is the owning PartyID or 0.
        If Not control Then Return "ISNULL(" & party & ",0)"
        ' The ancestor columns TreeID_1 through TreeID_10 of ViewTree are searched for any
        ' registered control, and the deepest one (highest TreeLevel) wins. There is no party-type
        ' filter, and the account's own TreeID is not excluded.
        Dim nearestControl = "(SELECT TOP(1) sc.TreeID FROM dbo.ViewTree cv " &
                             "JOIN dbo.TblSubLedgerControl sc ON ISNULL(sc.Del,0)=0 AND sc.TreeID IN(cv.TreeID_1,cv.TreeID_2,cv.TreeID_3,cv.TreeID_4,cv.TreeID_5,cv.TreeID_6,cv.TreeID_7,cv.TreeID_8,cv.TreeID_9,cv.TreeID_10) " &
                             "JOIN dbo.TblTree ct ON ct.TreeID=sc.TreeID WHERE cv.TreeID=" & treeIdSql & " ORDER BY ct.TreeLevel DESC)"
        ' An unowned account yields 0. Otherwise the link's ControlTreeID is used, with NULLIF
        ' turning a stored 0 into NULL so COALESCE falls through to the nearest ancestor control
        ' and then to 0. Example: a link with ControlTreeID 0, under controls 120 at level 3 and
        ' 45 at level 2, resolves to 120.
        Return "CASE WHEN " & party & " IS NULL THEN CONVERT(bigint,0) " &
               "ELSE COALESCE((SELECT TOP(1) NULLIF(pl.ControlTreeID,0) FROM dbo.TblPartyLink pl WHERE pl.TreeID=" & treeIdSql & " AND pl.Del=0)," &
               nearestControl & ",0) END"
    End Function

    ''' <summary>
    ''' تعبير عرض الحساب بصيغة: «‎<حساب إجمالي> / رقم - اسم الحساب»‎ عندما يكون للحساب جهة،
    ''' وإلا يُرجع عرض الحساب كما هو (fallbackSql) فيظل السلوك دون تغيير.
    ''' </summary>
    Public Shared Function AccountDisplaySql(treeIdSql As String, fallbackSql As String) As String
        ' When inactive the caller's expression is returned untouched, keeping existing output
        ' identical.
        If Not Active() Then Return fallbackSql
        ' Despite its name, this variable holds the control-account TreeID expression, not a
        ' PartyID.
        Dim party = PartyIdentitySql(treeIdSql, True)
        ' The result has the form "control name / leaf number - leaf name". If either lookup
        ' yields NULL the concatenation is NULL and COALESCE falls back. Example: control
        ' "Customers" with leaf 120105 "Ali" gives "Customers / 120105 - Ali". The control
        ' expression is embedded twice, so the generated SQL grows accordingly.
        Return "CASE WHEN " & party & ">0 THEN COALESCE((SELECT ct.TreeName FROM dbo.TblTree ct WHERE ct.TreeID=" & party & ")+N' / '+" &
               "(SELECT CONVERT(nvarchar(100),tt.TreeNum)+N' - '+tt.TreeName FROM dbo.TblTree tt WHERE tt.TreeID=" & treeIdSql & ")," &
               fallbackSql & ") ELSE " & fallbackSql & " END"
    End Function

    ''' <summary>نص عرض الاختيار المؤقت بصيغة: «‎<حساب إجمالي> / اسم الجهة»‎.</summary>
    Public Shared Function PendingDisplayName(cs As String, controlTreeID As Long, partyName As String) As String
        ' With no control chosen the bare party name is returned without a database call.
        If controlTreeID <= 0 Then Return partyName
        ' There is no Try here, so connection or query errors propagate to the caller.
        Using conn As New SqlConnection(cs),
              cmd As New SqlCommand("SELECT CONVERT(nvarchar(100),TreeNum)+N' - '+TreeName FROM dbo.TblTree WHERE TreeID=@control", conn)
            cmd.Parameters.Add("@control", SqlDbType.BigInt).Value = controlTreeID
            conn.Open()
            Dim value = cmd.ExecuteScalar()
            ' A missing control row degrades to the party name alone.
            If value Is Nothing OrElse value Is DBNull.Value Then Return partyName
            ' Unlike AccountDisplaySql, this includes the control's number. Example: control 1201
            ' "Customers" with party "Ali" gives "1201 - Customers / Ali".
            Return Convert.ToString(value, CultureInfo.InvariantCulture) & " / " & partyName
        End Using
    End Function

    ''' <summary>عرض جاهز لحساب خارج مصمم الشجرة: يضيف خلفية الجهة عند وجودها، وإلا fallback كما هو.</summary>
    Public Shared Function AccountDisplayName(cs As String, treeID As Long, fallbackName As String) As String
        ' Activation is judged on the global OBJ connection even though the query below runs
        ' against cs.
        If treeID <= 0 OrElse Not Active() Then Return fallbackName
        ' The fragment is generated with the parameter names @tree and @fallback, so every
        ' repeated occurrence binds to the two parameters added below.
        Using conn As New SqlConnection(cs),
              cmd As New SqlCommand("SELECT " & AccountDisplaySql("@tree", "@fallback"), conn)
            cmd.Parameters.Add("@tree", SqlDbType.BigInt).Value = treeID
            ' A Nothing fallback is sent as an empty string, truncated to 1000 characters.
            cmd.Parameters.Add("@fallback", SqlDbType.NVarChar, 1000).Value = If(fallbackName, "")
            conn.Open()
            Dim value = cmd.ExecuteScalar()
            ' A NULL result returns the original fallbackName, which may itself be Nothing.
            Return If(value Is Nothing OrElse value Is DBNull.Value, fallbackName, Convert.ToString(value, CultureInfo.InvariantCulture))
        End Using
    End Function

    ''' <summary>اسم الجهة المالكة لحساب؛ فارغ عند الغياب دون تغيير أسماء الحسابات.</summary>
    Public Shared Function PartyNameOf(cs As String, treeID As Long) As String
        If treeID <= 0 OrElse Not Active() Then Return ""
        ' Unlike AccountDisplayName, any failure here is swallowed and reported as an empty name.
        Try
            Using conn As New SqlConnection(cs),
                  cmd As New SqlCommand("SELECT " & PartyNameSql("@tree"), conn)
                cmd.Parameters.Add("@tree", SqlDbType.BigInt).Value = treeID
                conn.Open()
                Dim value = cmd.ExecuteScalar()
                ' PartyNameSql yields NULL for an unowned account, and that becomes an empty
                ' string.
                Return If(value Is Nothing OrElse IsDBNull(value), "", Convert.ToString(value, CultureInfo.InvariantCulture))
            End Using
        Catch
            Return ""
        End Try
    End Function

#End Region

#Region "قراءة"

    ''' <summary>
    ''' عناصر البطاقة التي يتولاها الأستاذ المساعد حسب أنواع الحسابات الإجمالية المسجلة.
    ''' فارغة عند عدم الجاهزية.
    ''' </summary>
    Public Shared Function SubLedgerHiddenCardItems() As HashSet(Of String)
        ' The empty set uses the same case-insensitive comparer as the overload, so callers can
        ' test membership the same way in both cases.
        If Not Active() Then Return New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' Controls are loaded from the global OBJ connection that Active just checked.
        Return SubLedgerHiddenCardItems(True, SilaSubLedgerControlService.LoadControls(OBJ.SQLconn.ConnectionString))
    End Function

    ''' <summary>
    ''' This overload takes its inputs directly, so the filtering can run without a database. A
    ''' disabled flag or a Nothing list gives an empty set.
    ''' </summary>
    Public Shared Function SubLedgerHiddenCardItems(enabled As Boolean, controls As IEnumerable(Of SilaSubLedgerControl)) As HashSet(Of String)
        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        If Not enabled OrElse controls Is Nothing Then Return result
        ' Only these six permission names are reported. A control whose PartyTypePermission maps
        ' to anything else is ignored.
        Dim relevantTypes As New HashSet(Of String)(
            {"BarCustomer", "BarSupplier", "BarEmployee", "BarMandob", "BarOtherMaden", "BarOtherDaen"},
            StringComparer.OrdinalIgnoreCase)
        For Each c In controls
            Dim item = SilaSubLedgerControlService.PartyTypePermission(c.PartyType)
            ' Several controls of the same type collapse into one set entry.
            If relevantTypes.Contains(item) Then result.Add(item)
        Next
        Return result
    End Function

    ''' <summary>خريطة تسمية: لكل حساب، جهته المالكة الحالية.</summary>
    Public Shared Function LeafOwnerMap(cs As String) As DataTable
        ' Columns are defined before the schema check, so callers always receive the same shape,
        ' even when it is empty.
        Dim result As New DataTable("LeafOwners")
        result.Columns.Add("TreeID", GetType(Long))
        result.Columns.Add("PartyID", GetType(Long))
        result.Columns.Add("PartyName", GetType(String))
        If Not SchemaReady(cs) Then Return result
        ' This is the same precedence as PartyNameSql, applied in bulk. Links of any currency come
        ' first, then direct customer and supplier accounts, and ROW_NUMBER keeps one row per
        ' TreeID ordered by Priority then PartyID. The map therefore agrees with the per-row SQL
        ' expressions. Zero TreeIDs from the direct columns are excluded.
        Using conn As New SqlConnection(cs),
              da As New SqlDataAdapter(";WITH owners AS (" &
                "SELECT l.TreeID,p.PartyID,p.PartyName,0 AS Priority FROM dbo.TblPartyLink l JOIN dbo.TblParty p ON p.PartyID=l.PartyID AND p.Del=0 WHERE l.Del=0 " &
                "UNION ALL SELECT CustomerTreeID,PartyID,PartyName,1 FROM dbo.TblParty WHERE Del=0 AND CustomerTreeID>0 " &
                "UNION ALL SELECT SupplierTreeID,PartyID,PartyName,1 FROM dbo.TblParty WHERE Del=0 AND SupplierTreeID>0), " &
                "ranked AS (SELECT TreeID,PartyID,PartyName,ROW_NUMBER() OVER(PARTITION BY TreeID ORDER BY Priority,PartyID) AS rn FROM owners) " &
                "SELECT TreeID,PartyID,PartyName FROM ranked WHERE rn=1", conn)
            da.Fill(result)
        End Using
        Return result
    End Function

    ''' <summary>
    ''' كل حسابات البطاقة مع حسابها الإجمالي ونوعها ورصيدها الحالي من القيود،
    ''' وحالة الرابط (حالي/سابق)، بحيث يبقى الرقم التاريخي مرئيًا.
    ''' </summary>
    Public Shared Function LoadPartyAccounts(cs As String, partyID As Long) As DataTable
        Dim result As New DataTable("PartyAccounts")
        ' Unlike LeafOwnerMap, the early return gives a table with no columns at all.
        If partyID <= 0 OrElse Not SchemaReady(cs) Then Return result
        ' Direct customer and supplier accounts are added only when no live link exists for that
        ' TreeID, which avoids duplicate rows. These rows get ControlTreeID 0 and IsCurrent 1.
        ' Balance sums ma minus da over entries that are neither waiting (DocumentWait=1) nor
        ' deleted, as decimal(19,3). Current links sort first, then by account number.
        Using conn As New SqlConnection(cs),
              da As New SqlDataAdapter(";WITH links AS (" &
                "SELECT l.TreeID,l.ControlTreeID,l.PartyType,l.IsCurrent FROM dbo.TblPartyLink l WHERE l.PartyID=@party AND l.Del=0 " &
                "UNION ALL " &
                "SELECT p.CustomerTreeID,0,N'Customer',1 FROM dbo.TblParty p WHERE p.PartyID=@party AND p.Del=0 AND p.CustomerTreeID>0 AND NOT EXISTS(SELECT 1 FROM dbo.TblPartyLink l WHERE l.TreeID=p.CustomerTreeID AND l.Del=0) " &
                "UNION ALL " &
                "SELECT p.SupplierTreeID,0,N'Supplier',1 FROM dbo.TblParty p WHERE p.PartyID=@party AND p.Del=0 AND p.SupplierTreeID>0 AND NOT EXISTS(SELECT 1 FROM dbo.TblPartyLink l WHERE l.TreeID=p.SupplierTreeID AND l.Del=0)) " &
                "SELECT t.TreeID,t.TreeParentID,l.ControlTreeID,l.PartyType,CONVERT(nvarchar(100),t.TreeNum) AS TreeNum,t.TreeName, " &
                "ISNULL(CONVERT(nvarchar(100),c.TreeNum)+N' - '+c.TreeName,N'غير مسجل') AS ControlName, " &
                "CONVERT(decimal(19,3),ISNULL((SELECT SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) FROM dbo.TblQaid q WHERE q.TreeID=t.TreeID AND q.DocumentWait<>1 AND q.Del<>1),0)) AS Balance, " &
                "CASE WHEN l.IsCurrent=1 THEN N'حالي' ELSE N'سابق' END AS LinkStatus " &
                "FROM links l JOIN dbo.TblTree t ON t.TreeID=l.TreeID AND ISNULL(t.Del,0)<>1 " &
                "LEFT JOIN dbo.TblTree c ON c.TreeID=l.ControlTreeID ORDER BY l.IsCurrent DESC,t.TreeNum", conn)
            da.SelectCommand.Parameters.Add("@party", SqlDbType.BigInt).Value = partyID
            da.Fill(result)
        End Using
        ' The caption column is added after Fill because it is computed in code from PartyType
        ' rather than in SQL.
        result.Columns.Add("PartyTypeCaption", GetType(String))
        For Each row In result.Rows.Cast(Of DataRow)().ToList()
            Dim normalizedType = Convert.ToString(row("PartyType"), CultureInfo.InvariantCulture)
            ' The stored type is mapped through the control service, so captions follow whatever
            ' naming that service applies.
            row("PartyTypeCaption") = SilaSubLedgerControlService.PartyTypeCaption(normalizedType)
        Next
        Return result
    End Function

    ''' <summary>روابط الجهة بترتيب زمني. بدون includeHistorical تُرجَع الجارية فقط.</summary>
    Public Shared Function GetLinks(cs As String, partyID As Long, includeHistorical As Boolean) As List(Of SilaPartyLinkInfo)
        ' A private connection without a transaction, for callers outside any write.
        Using conn As New SqlConnection(cs)
            conn.Open()
            Return GetLinksWithin(conn, Nothing, partyID, includeHistorical)
        End Using
    End Function

    ''' <summary>
    ''' The connection must already be open. When it has an active local transaction, ADO.NET
    ''' requires that same transaction to be passed as tx.
    ''' </summary>
    Public Shared Function GetLinksWithin(connection As SqlConnection, tx As SqlTransaction, partyID As Long, includeHistorical As Boolean) As List(Of SilaPartyLinkInfo)
        Dim result As New List(Of SilaPartyLinkInfo)
        ' Non-positive ids return an empty list without querying.
        If partyID <= 0 Then Return result
        ' Links whose account is deleted are dropped. includeHistorical only removes the IsCurrent
        ' filter, and rows come current-first, then in LinkID (creation) order.
        Using cmd As New SqlCommand(
                "SELECT l.LinkID, l.PartyID, l.TreeID, l.ControlTreeID, l.PartyType, " &
                "CONVERT(bit,l.IsCurrent) AS IsCurrent, CONVERT(nvarchar(100),t.TreeNum) AS TreeNum, t.TreeName " &
                "FROM dbo.TblPartyLink l JOIN dbo.TblTree t ON t.TreeID=l.TreeID " &
                "WHERE l.PartyID=@party AND l.Del=0 AND ISNULL(t.Del,0)<>1" &
                If(includeHistorical, "", " AND l.IsCurrent=1") &
                " ORDER BY l.IsCurrent DESC, l.LinkID", connection, tx)
            cmd.Parameters.Add("@party", SqlDbType.BigInt).Value = partyID
            Using reader = cmd.ExecuteReader()
                While reader.Read()
                    result.Add(New SilaPartyLinkInfo With {
                        .LinkID = Convert.ToInt64(reader("LinkID"), CultureInfo.InvariantCulture),
                        .PartyID = Convert.ToInt64(reader("PartyID"), CultureInfo.InvariantCulture),
                        .TreeID = Convert.ToInt64(reader("TreeID"), CultureInfo.InvariantCulture),
                        .ControlTreeID = Convert.ToInt64(reader("ControlTreeID"), CultureInfo.InvariantCulture),
                        .PartyType = Convert.ToString(reader("PartyType"), CultureInfo.InvariantCulture),
                        .IsCurrent = Convert.ToBoolean(reader("IsCurrent"), CultureInfo.InvariantCulture),
                        .TreeNum = Convert.ToString(reader("TreeNum"), CultureInfo.InvariantCulture),
                        .TreeName = Convert.ToString(reader("TreeName"), CultureInfo.InvariantCulture)
                    })
                End While
            End Using
        End Using
        Return result
    End Function

    ''' <summary>كل حسابات البطاقة: الحسابات المباشرة (زبون/مورد) والروابط الجارية والتاريخية.</summary>
    Public Shared Function OwnedTreeIds(cs As String, partyID As Long) As List(Of Long)
        Dim result As New List(Of Long)
        ' Non-positive ids short-circuit to an empty list.
        If partyID <= 0 Then Return result
        Using conn As New SqlConnection(cs)
            conn.Open()
            ' Direct accounts are always queried, while link rows are appended only once the link
            ' schema is ready. Historical links are included because IsCurrent is not filtered,
            ' and UNION plus DISTINCT remove duplicates. The outer TreeID>0 filter drops zero
            ' placeholders.
            Dim sql = "SELECT DISTINCT x.TreeID FROM (" &
                      "SELECT CustomerTreeID AS TreeID FROM dbo.TblParty WHERE PartyID=@party AND Del=0 AND CustomerTreeID IS NOT NULL " &
                      "UNION SELECT SupplierTreeID FROM dbo.TblParty WHERE PartyID=@party AND Del=0 AND SupplierTreeID IS NOT NULL" &
                      If(SchemaReady(cs),
                         " UNION SELECT l.TreeID FROM dbo.TblPartyLink l JOIN dbo.TblParty p ON p.PartyID=l.PartyID AND p.Del=0 WHERE l.PartyID=@party AND l.Del=0",
                         "") &
                      ") x WHERE x.TreeID>0"
            Using cmd As New SqlCommand(sql, conn)
                cmd.Parameters.Add("@party", SqlDbType.BigInt).Value = partyID
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        result.Add(Convert.ToInt64(reader(0), CultureInfo.InvariantCulture))
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

#End Region

#Region "صلاحيات الأستاذ المساعد"

    ''' <summary>
    ''' الحسابات الإجمالية المتاحة للاختيار، بعد حل النطاق عبر VelratoSubLedgerPickPolicy.
    ''' </summary>
    Public Shared Function EligibleControls(cs As String, role As VelratoSubLedgerPickRole, typeHint As String, callerConditional As String) As List(Of SilaSubLedgerControl)
        ' No schema means no controls, and the pick policy is not resolved at all.
        If Not SchemaReady(cs) Then Return New List(Of SilaSubLedgerControl)
        Return EligibleControls(VelratoSubLedgerPickPolicy.ResolveFor(cs, role, typeHint, callerConditional), role, typeHint)
    End Function

    ''' <summary>الحسابات الإجمالية ضمن النطاق، مع استبعاد الضمنية وتصفية النوع عند دور الجهة.</summary>
    Public Shared Function EligibleControls(scope As VelratoSubLedgerPickScope, role As VelratoSubLedgerPickRole, typeHint As String) As List(Of SilaSubLedgerControl)
        Dim result As New List(Of SilaSubLedgerControl)
        ' A null or disabled scope offers nothing.
        If scope Is Nothing OrElse Not scope.Enabled Then Return result
        Dim normalized = SilaSubLedgerControlService.NormalizePartyType(typeHint)
        For Each item In scope.Controls
            ' Implicit controls stay in the scope for other checks but are never offered for
            ' picking.
            If scope.ImplicitControlIds.Contains(item.TreeID) Then Continue For
            ' Type filtering applies only to the Party role with a non-empty hint. Example: a hint
            ' normalized to Customer drops Supplier controls, while other roles keep every type.
            If role = VelratoSubLedgerPickRole.Party AndAlso normalized <> "" AndAlso item.PartyType <> normalized Then Continue For
            result.Add(item)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Decides whether an existing current link can be reused for this pick. A type mismatch under
    ''' the Party role rejects the link first. With a chosen control, the link must point to it, or
    ''' have no control and share the type of that chosen eligible control. Otherwise a stored
    ''' control must be eligible, and a link without one falls back to a type-permission check.
    ''' Example: chosen 500, link ControlTreeID 0 of type Customer, and eligible control 500 of type
    ''' Customer gives True.
    ''' </summary>
    Private Shared Function LinkIsAppropriate(link As SilaPartyLinkInfo,
                                              controls As IList(Of SilaSubLedgerControl),
                                              role As VelratoSubLedgerPickRole,
                                              hint As String,
                                              chosenControlID As Long) As Boolean
        If role = VelratoSubLedgerPickRole.Party AndAlso hint <> "" AndAlso
           Not String.Equals(link.PartyType, hint, StringComparison.OrdinalIgnoreCase) Then Return False
        If chosenControlID > 0 Then
            Return link.ControlTreeID = chosenControlID OrElse
                   (link.ControlTreeID = 0 AndAlso controls.Any(Function(c) c.TreeID = chosenControlID AndAlso String.Equals(c.PartyType, link.PartyType, StringComparison.OrdinalIgnoreCase)))
        End If
        If link.ControlTreeID > 0 Then Return controls.Any(Function(c) c.TreeID = link.ControlTreeID)
        ' Links with no recorded control are judged by whether the current user may pick their
        ' party type.
        Return VelratoSubLedgerPickPolicy.CanPickType(SilaSubLedgerControlService.PartyTypePermission(link.PartyType))
    End Function

    Public Shared Function DecidePick(cs As String, partyID As Long, scope As VelratoSubLedgerPickScope,
                                      role As VelratoSubLedgerPickRole, typeHint As String,
                                      chosenControlID As Long) As SilaPartyPickDecision
        Dim decision As New SilaPartyPickDecision()
        ' The guard returns a decision that carries only a message, leaving Outcome at its
        ' default.
        If partyID <= 0 OrElse scope Is Nothing OrElse Not scope.Enabled OrElse Not SchemaReady(cs) Then
            decision.Message = "الأستاذ المساعد غير مفعّل أو بطاقة الجهة غير جاهزة."
            Return decision
        End If
        ' The hint is normalized once and used for both EligibleControls and LinkIsAppropriate, so
        ' both compare the same form.
        Dim hint = SilaSubLedgerControlService.NormalizePartyType(typeHint)
        Dim controls = EligibleControls(scope, role, hint)
        ' Only current links are candidates. Historical ones are never reused.
        Dim links = GetLinks(cs, partyID, False).
            Where(Function(l) LinkIsAppropriate(l, controls, role, hint, chosenControlID)).ToList()
        ' Exactly one suitable link is used without prompting.
        If links.Count = 1 Then
            decision.Outcome = VelratoPartyPickOutcome.UseExisting
            decision.Links.AddRange(links)
        ElseIf links.Count > 1 Then
            decision.Outcome = VelratoPartyPickOutcome.ChooseLink
            decision.Links.AddRange(links)
            ' Controls are offered alongside the links only when none was chosen, and only those
            ' no listed link already uses. Example: links under 500 and 510 with eligible controls
            ' 500, 510 and 520 offer 520, giving ChooseLinkOrControl.
            If chosenControlID = 0 Then
                decision.Controls.AddRange(controls.Where(Function(c) links.All(Function(l) l.ControlTreeID <> c.TreeID)))
                If decision.Controls.Count > 0 Then decision.Outcome = VelratoPartyPickOutcome.ChooseLinkOrControl
            End If
        Else
            ' Without a matching link, a chosen control narrows the candidates to itself.
            If chosenControlID > 0 Then controls = controls.Where(Function(c) c.TreeID = chosenControlID).ToList()
            ' The message checks run in a fixed order: implicit control, then out of scope, then
            ' permission denial, then policy notice, then type mismatch, then the generic case.
            ' The first match explains why nothing can be created. The Outcome is left at its
            ' default.
            If controls.Count = 0 Then
                If chosenControlID > 0 AndAlso scope.ImplicitControlIds.Contains(chosenControlID) Then
                    decision.Message = "الحساب المختار غير مفعّل للأستاذ المساعد. راجع «إعداد الأستاذ المساعد» أو اختر حسابًا تحليليًا."
                ElseIf chosenControlID > 0 AndAlso Not scope.Controls.Any(Function(c) c.TreeID = chosenControlID) Then
                    decision.Message = "الحساب المالي لم يعد متاحًا ضمن نطاق المستند وصلاحياتك. اختر حسابًا ماليًا مسموحًا."
                ElseIf scope.DeniedTypes.Count > 0 AndAlso scope.Controls.Count = 0 Then
                    decision.Message = "لا تملك صلاحية استخدام أنواع الأستاذ المساعد المتاحة لهذا المستند."
                ElseIf scope.Notice <> "" Then
                    decision.Message = scope.Notice
                ElseIf chosenControlID > 0 Then
                    decision.Message = "نوع الحساب المالي المختار غير مسموح في هذه الخانة. اختر حسابًا من النوع المطلوب."
                Else
                    decision.Message = "لا يوجد حساب مالي مفعّل للأستاذ المساعد ضمن نطاق المستند. راجع «إعداد الأستاذ المساعد»."
                End If
                Return decision
            End If
            decision.Controls.AddRange(controls)
            ' One control allows direct creation. More than one requires a choice, since zero
            ' already returned above.
            decision.Outcome = If(controls.Count = 1, VelratoPartyPickOutcome.CreateWithControl, VelratoPartyPickOutcome.ChooseControl)
        End If
        Return decision
    End Function

    ''' <summary>يحل النطاق عبر VelratoSubLedgerPickPolicy ثم يقرر الاختيار.</summary>
    Public Shared Function DecidePick(cs As String, partyID As Long, role As VelratoSubLedgerPickRole,
                                      typeHint As String, callerConditional As String,
                                      Optional chosenControlID As Long = 0) As SilaPartyPickDecision
        ' The scope is resolved from the policy and then the scope-based overload decides. An
        ' omitted chosenControlID is 0.
        Return DecidePick(cs, partyID, VelratoSubLedgerPickPolicy.ResolveFor(cs, role, typeHint, callerConditional), role, typeHint, chosenControlID)
    End Function

    ''' <summary>استعلام أسماء الجهات للنافذة، مع عدد الروابط الجارية والحساب المرتبط بالإجمالي المختار.</summary>
    Public Shared Function PickerPartyRowsSql(typeHint As String,
                                              searchWords As IEnumerable(Of String),
                                              limited As Boolean) As String
        ' Passing 0 as the control leaves the linked-account columns empty for every row.
        Return PickerPartyRowsSql(typeHint, searchWords, limited, 0)
    End Function

    Public Shared Function PickerPartyRowsSql(typeHint As String,
                                              searchWords As IEnumerable(Of String),
                                              limited As Boolean,
                                              chosenControlID As Long) As String
        ' The normalized kind drives the type filter, and quotes are doubled before the kind is
        ' placed in a literal.
        Dim kind = SilaSubLedgerControlService.NormalizePartyType(typeHint)
        Dim typeFilter = If(kind = "", "", " AND l.PartyType=N'" & kind.Replace("'", "''") & "'")
        ' cnt counts the party's current links to non-deleted accounts. leaf takes the newest
        ' current link under the chosen control. When no control is chosen, "1=0" empties leaf, so
        ' the Linked columns read 0, empty and 0. Math.Max keeps the spliced number non-negative,
        ' and limited adds TOP(20).
        Dim sql = "SELECT " & If(limited, "TOP(20) ", "") &
                  "p.PartyID, p.PartyName, ISNULL(cnt.N,0) AS LinkCount, ISNULL(leaf.TreeID,0) AS LinkedTreeID, " &
                  "ISNULL(leaf.TreeNum,N'') AS LinkedTreeNum, ISNULL(leaf.TreeMelsavel,0) AS LinkedTreeMelsavel " &
                  "FROM dbo.TblParty p OUTER APPLY (SELECT COUNT(*) AS N FROM dbo.TblPartyLink l JOIN dbo.TblTree t ON t.TreeID=l.TreeID AND ISNULL(t.Del,0)<>1 WHERE l.PartyID=p.PartyID AND l.Del=0 AND l.IsCurrent=1" & typeFilter & ") cnt " &
                  "OUTER APPLY (SELECT TOP(1) t.TreeID, CONVERT(nvarchar(100),t.TreeNum) AS TreeNum, t.TreeMelsavel " &
                  "FROM dbo.TblPartyLink l JOIN dbo.TblTree t ON t.TreeID=l.TreeID AND ISNULL(t.Del,0)<>1 " &
                  "WHERE l.PartyID=p.PartyID AND l.Del=0 AND l.IsCurrent=1 AND l.ControlTreeID=" & Math.Max(0L, chosenControlID).ToString(CultureInfo.InvariantCulture) &
                  " AND " & If(chosenControlID > 0, "1=1", "1=0") & typeFilter &
                  " ORDER BY l.LinkID DESC) leaf WHERE p.Del=0"
        ' Nothing for searchWords acts as no words. Each non-blank word adds its own AND LIKE, so
        ' every word must appear in the name in any order. Example: "ali trade" matches "Trade Ali
        ' Co".
        For Each w In If(searchWords, Enumerable.Empty(Of String)())
            Dim word = VelratoSqlText.EscapeLikeText((If(w, "")).Trim())
            If word <> "" Then sql &= " AND p.PartyName LIKE N'%" & word & "%'"
        Next
        ' The ORDER BY is the final clause, which lets PickerPartyRowsPageSql append OFFSET/FETCH;
        ' SQL Server requires ORDER BY for those.
        Return sql & " ORDER BY p.PartyName, p.PartyID"
    End Function

    Public Shared Function PickerPartyRowsPageSql(typeHint As String,
                                                  searchWords As IEnumerable(Of String),
                                                  rowLimit As Integer,
                                                  chosenControlID As Long,
                                                  showHidden As Boolean,
                                                  costID As Long,
                                                  filterByCost As Boolean,
                                                  Optional offset As Integer = 0) As String
        ' The unlimited form is used because TOP cannot be combined with OFFSET/FETCH.
        Dim sql = PickerPartyRowsSql(typeHint, searchWords, False, chosenControlID)
        ' Offset is clamped to at least 0 and the page size to at least 1. Example: offset -5 with
        ' rowLimit 0 becomes OFFSET 0 ROWS FETCH NEXT 1 ROWS ONLY.
        sql &= " OFFSET " & Math.Max(0, offset).ToString(CultureInfo.InvariantCulture) &
               " ROWS FETCH NEXT " & Math.Max(1, rowLimit).ToString(CultureInfo.InvariantCulture) & " ROWS ONLY"
        ' Hidden accounts are excluded from both counts and the linked account unless showHidden
        ' is set.
        Dim treeFilter = If(showHidden, "", " AND ISNULL(t.HideTree,0)=0")
        ' The cost filter applies only when requested with a non-zero costID. Accounts flagged
        ' ChShowInAllTreeCost pass regardless.
        If filterByCost AndAlso costID <> 0 Then
            treeFilter &= " AND (t.TreeCostID=" & costID.ToString(CultureInfo.InvariantCulture) & " OR t.ChShowInAllTreeCost=1)"
        End If
        ' The Replace matches the exact WHERE text in both OUTER APPLY subqueries, so the filter
        ' reaches the count and the linked-leaf lookup. If that text changes in
        ' PickerPartyRowsSql, the Replace silently stops applying.
        Return sql.Replace("WHERE l.PartyID=p.PartyID AND l.Del=0 AND l.IsCurrent=1",
                            "WHERE l.PartyID=p.PartyID AND l.Del=0 AND l.IsCurrent=1" & treeFilter)
    End Function
#End Region

#Region "الترحيل داخل معاملة"

    ''' <summary>
    ''' يحوّل الاختيار (جهة + حساب إجمالي نوعه يطابق الحركة) إلى حساب تحليلي داخل معاملة SQL قائمة.
    ''' يُنشأ الحساب تحت الحساب الإجمالي ويُسجَّل رابطه عبر ControlTreeID وملكية الجهة.
    ''' </summary>
    Public Shared Function ResolvePostingAccountWithin(connection As SqlConnection,
                                                       tx As SqlTransaction,
                                                       partyID As Long,
                                                       controlTreeID As Long,
                                                       partyType As String,
                                                       user As Long) As Long
        ' The transaction must belong to this very connection, because every command below is
        ' bound to both.
        If connection Is Nothing OrElse tx Is Nothing OrElse tx.Connection IsNot connection Then
            Throw New ArgumentException("يلزم سياق معاملة لإنشاء الحساب التحليلي.")
        End If
        If partyID <= 0 OrElse controlTreeID <= 0 Then Throw New SilaPartyLinkException("PARTY_ARGUMENT", "اختر بطاقة الجهة والحساب الإجمالي.")

        ' The sub-ledger switch is re-read inside the transaction under HOLDLOCK, so it cannot
        ' change before commit. A missing row makes ExecuteScalar return Nothing, which converts
        ' to 0, and the call is refused.
        Using checkProg As New SqlCommand("SELECT TOP(1) ISNULL(UseSubLedger,0) FROM dbo.TblProgSetting WITH(HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber", connection, tx)
            If Convert.ToInt32(checkProg.ExecuteScalar(), CultureInfo.InvariantCulture) <> 1 Then
                Throw New SilaPartyLinkException("SUBLEDGER_DISABLED", "الأستاذ المساعد غير مفعّل الآن؛ أعد اختيار الحساب.")
            End If
        End Using

        ' The numbering lock is taken before any of the reads below, and in particular before
        ' NextNumberFor computes the new number.
        VelratoTreeImportProfile.AcquireNumberingLock(connection, tx)

        Dim partyName As String
        ' UPDLOCK with HOLDLOCK keeps the party row from changing or disappearing until the
        ' transaction ends. The trimmed name becomes the new leaf's name, so a blank name is
        ' refused.
        Using cmd As New SqlCommand("SELECT TOP(1) PartyName FROM dbo.TblParty WITH (UPDLOCK,HOLDLOCK) WHERE PartyID=@party AND Del=0", connection, tx)
            cmd.Parameters.Add("@party", SqlDbType.BigInt).Value = partyID
            Dim value = cmd.ExecuteScalar()
            If value Is Nothing OrElse IsDBNull(value) Then Throw New SilaPartyLinkException("PARTY_MISSING", "بطاقة الجهة لم تعد موجودة؛ أعد اختيارها.")
            partyName = Convert.ToString(value, CultureInfo.InvariantCulture).Trim()
            If partyName.Length = 0 Then Throw New SilaPartyLinkException("PARTY_NAME", "بطاقة الجهة بلا اسم.")
        End Using

        Dim controlType As String
        ' The control must be registered, not deleted, and backed by a non-deleted tree row. Its
        ' row is locked like the party row.
        Using cmd As New SqlCommand(
                "SELECT TOP(1) c.PartyType FROM dbo.TblSubLedgerControl c WITH (UPDLOCK,HOLDLOCK) " &
                "JOIN dbo.TblTree t ON t.TreeID=c.TreeID AND ISNULL(t.Del,0)<>1 " &
                "WHERE c.TreeID=@control AND ISNULL(c.Del,0)=0", connection, tx)
            cmd.Parameters.Add("@control", SqlDbType.BigInt).Value = controlTreeID
            Dim value = cmd.ExecuteScalar()
            If value Is Nothing OrElse IsDBNull(value) Then Throw New SilaPartyLinkException("CONTROL_NOT_ELIGIBLE", "الحساب المختار ليس حسابًا إجماليًا مسجلًا في «إعداد الأستاذ المساعد».")
            controlType = SilaSubLedgerControlService.NormalizePartyType(Convert.ToString(value, CultureInfo.InvariantCulture))
        End Using
        If controlType = "" Then Throw New SilaPartyLinkException("CONTROL_NOT_ELIGIBLE", "نوع الحساب الإجمالي غير محدد.")

        ' An empty requested type skips the comparison. Example: Supplier against a Customer
        ' control raises CONTROL_TYPE.
        Dim expectedType = SilaSubLedgerControlService.NormalizePartyType(partyType)
        If expectedType <> "" AndAlso expectedType <> controlType Then
            Throw New SilaPartyLinkException("CONTROL_TYPE", "الحساب الإجمالي من نوع مختلف عن نوع الحركة.")
        End If

        ' Reusing the newest current leaf under the same party, type and control makes repeated
        ' calls return one TreeID instead of creating a second leaf.
        Dim existing = ExistingCurrentLeaf(connection, tx, partyID, controlType, controlTreeID)
        If existing > 0 Then Return existing

        Dim parentNumber As String
        Dim profile As String
        Dim parentLevel As Long
        ' The parent's number, type profile and level feed the new leaf, which is placed one level
        ' below the parent.
        Using cmd As New SqlCommand("SELECT TOP(1) CONVERT(nvarchar(100),TreeNum), TreeType, ISNULL(TreeLevel,0) FROM dbo.TblTree WITH (UPDLOCK,HOLDLOCK) WHERE TreeID=@control AND ISNULL(Del,0)<>1", connection, tx)
            cmd.Parameters.Add("@control", SqlDbType.BigInt).Value = controlTreeID
            Using reader = cmd.ExecuteReader()
                If Not reader.Read() Then Throw New SilaPartyLinkException("CONTROL_NOT_ELIGIBLE", "الحساب الإجمالي غير موجود في دليل الحسابات.")
                parentNumber = Convert.ToString(reader(0), CultureInfo.InvariantCulture)
                profile = If(reader.IsDBNull(1), "", Convert.ToString(reader(1), CultureInfo.InvariantCulture))
                parentLevel = Convert.ToInt64(reader(2), CultureInfo.InvariantCulture)
            End Using
        End Using

        ' A non-empty message from CheckParentById vetoes the parent and is passed on as the error
        ' text.
        Dim parentParent = VelratoTreeImportProfile.CheckParentById(connection, tx, controlTreeID)
        If parentParent <> "" Then Throw New SilaPartyLinkException("PARENT_REFUSED", parentParent)

        Dim treeType As Long = 0
        Dim defaultCurrency As Long = 0
        ' Without a settings row, both the numbering type and the currency stay 0.
        Using cmd As New SqlCommand("SELECT TOP(1) CONVERT(bigint,ISNULL(TreeType,0)), CONVERT(bigint,ISNULL(CurrID,0)) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber", connection, tx)
            Using reader = cmd.ExecuteReader()
                If reader.Read() Then
                    treeType = Convert.ToInt64(reader(0), CultureInfo.InvariantCulture)
                    defaultCurrency = Convert.ToInt64(reader(1), CultureInfo.InvariantCulture)
                End If
            End Using
        End Using
        ' A missing default currency falls back to the system currency, and any failure in that
        ' conversion leaves 0.
        If defaultCurrency <= 0 Then
            Try
                defaultCurrency = CLng(OBJ.ToDec(SysCurrID, Nothing))
            Catch
                defaultCurrency = 0
            End Try
        End If

        ' The generated number must pass validation and not already exist in this transaction's
        ' view, otherwise NUMBER_CONFLICT is raised with the number itself.
        Dim number = VelratoTreeImportProfile.NextNumberFor(connection, tx, controlTreeID, parentNumber, treeType)
        If Not VelratoTreeImportProfile.IsValidNumber(number.TreeNum) OrElse VelratoTreeImportProfile.NumberExists(connection, tx, number.TreeNum) Then
            Throw New SilaPartyLinkException("NUMBER_CONFLICT", "رقم الحساب التحليلي الجديد غير صالح أو مكرر: " & number.TreeNum)
        End If
        ' The existing column set is read inside the same transaction and handed to the insert.
        ' The new leaf sits at parentLevel + 1, for example level 4 under a level-3 control.
        Dim columns = VelratoTreeImportProfile.ExistingColumns(connection, tx)
        Dim treeID = VelratoTreeImportProfile.InsertAccountCore(
            connection, tx, columns, controlTreeID, parentLevel + 1, number, partyName, profile, defaultCurrency, user, Nothing, 0)
        If treeID <= 0 Then Throw New SilaPartyLinkException("LEAF_INSERT", "لم يُنشأ الحساب التحليلي.")
        ' No retirement is needed first, because ExistingCurrentLeaf found no current leaf for
        ' this party, type and control.
        InsertLink(connection, tx, partyID, treeID, controlTreeID, controlType, user)

        ' Exactly one row must show the new account as a child of the control, with a current link
        ' owned by this party under that control. Any other count throws, and the caller's
        ' transaction is then expected to roll back, as ResolvePostingAccount does.
        Using cmd As New SqlCommand(
                "SELECT COUNT(*) FROM dbo.TblTree t JOIN dbo.TblPartyLink l ON l.TreeID=t.TreeID AND l.Del=0 AND l.IsCurrent=1 " &
                "WHERE t.TreeID=@tree AND t.TreeParentID=@control AND ISNULL(t.Del,0)<>1 AND l.PartyID=@party AND l.ControlTreeID=@control", connection, tx)
            cmd.Parameters.Add("@tree", SqlDbType.BigInt).Value = treeID
            cmd.Parameters.Add("@control", SqlDbType.BigInt).Value = controlTreeID
            cmd.Parameters.Add("@party", SqlDbType.BigInt).Value = partyID
            If Convert.ToInt32(cmd.ExecuteScalar(), CultureInfo.InvariantCulture) <> 1 Then
                Throw New SilaPartyLinkException("LINK_VERIFY", "تعذر التحقق من الحساب التحليلي الجديد ورابطه.")
            End If
        End Using

        Return treeID
    End Function

    ''' <summary>غلاف عام يضمن معاملة معزولة للواجهات.</summary>
    Public Shared Function ResolvePostingAccount(cs As String, partyID As Long, controlTreeID As Long, partyType As String, user As Long) As Long
        Using connection As New SqlConnection(cs)
            connection.Open()
            ' Serializable isolation keeps the range reads and locks above in force until commit.
            Using tx = connection.BeginTransaction(IsolationLevel.Serializable)
                Try
                    Dim result = ResolvePostingAccountWithin(connection, tx, partyID, controlTreeID, partyType, user)
                    tx.Commit()
                    Return result
                Catch
                    ' A rollback failure is swallowed so that Throw re-raises the original error
                    ' with its stack.
                    Try : tx.Rollback() : Catch : End Try
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' This is a read-only preview with no locks and no creation. It returns the newest current
    ''' leaf for the party under a registered control of the same type, or 0 when none exists or any
    ''' error occurs.
    ''' </summary>
    Public Shared Function PeekPostingAccount(cs As String, partyID As Long, controlTreeID As Long) As Long
        If partyID <= 0 OrElse controlTreeID <= 0 OrElse Not SchemaReady(cs) Then Return 0
        Try
            Using conn As New SqlConnection(cs),
                  cmd As New SqlCommand("SELECT TOP(1) l.TreeID FROM dbo.TblPartyLink l JOIN dbo.TblTree t ON t.TreeID=l.TreeID AND ISNULL(t.Del,0)<>1 JOIN dbo.TblSubLedgerControl c ON c.TreeID=l.ControlTreeID AND c.PartyType=l.PartyType AND ISNULL(c.Del,0)=0 WHERE l.PartyID=@party AND l.ControlTreeID=@control AND l.IsCurrent=1 AND l.Del=0 ORDER BY l.LinkID DESC", conn)
                cmd.Parameters.Add("@party", SqlDbType.BigInt).Value = partyID
                cmd.Parameters.Add("@control", SqlDbType.BigInt).Value = controlTreeID
                conn.Open()
                Dim value = cmd.ExecuteScalar()
                Return If(value Is Nothing OrElse IsDBNull(value), 0, Convert.ToInt64(value, CultureInfo.InvariantCulture))
            End Using
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>آخر رابط جارٍ لنفس الجهة وتحت نفس الإجمالي.</summary>
    Private Shared Function ExistingCurrentLeaf(connection As SqlConnection, tx As SqlTransaction,
                                                partyID As Long, partyType As String, controlTreeID As Long) As Long
        ' The locks hold the matched range until commit, so a concurrent creator for the same slot
        ' waits. If several current links exist, the newest LinkID wins.
        Using cmd As New SqlCommand(
                "SELECT TOP(1) l.TreeID FROM dbo.TblPartyLink l WITH (UPDLOCK,HOLDLOCK) " &
                "JOIN dbo.TblTree t ON t.TreeID=l.TreeID AND ISNULL(t.Del,0)<>1 " &
                "WHERE l.PartyID=@party AND l.PartyType=@type AND l.ControlTreeID=@control AND l.IsCurrent=1 AND l.Del=0 ORDER BY l.LinkID DESC", connection, tx)
            cmd.Parameters.Add("@party", SqlDbType.BigInt).Value = partyID
            cmd.Parameters.Add("@type", SqlDbType.NVarChar, 20).Value = partyType
            cmd.Parameters.Add("@control", SqlDbType.BigInt).Value = controlTreeID
            Dim value = cmd.ExecuteScalar()
            Return If(value Is Nothing OrElse IsDBNull(value), 0, Convert.ToInt64(value, CultureInfo.InvariantCulture))
        End Using
    End Function

    ''' <summary>
    ''' Inserts a current, non-deleted link stamped with the server clock. It retires nothing, so
    ''' callers must clear any other current link of the same slot first.
    ''' </summary>
    Private Shared Sub InsertLink(connection As SqlConnection, tx As SqlTransaction,
                                  partyID As Long, treeID As Long, controlTreeID As Long,
                                  partyType As String, user As Long)
        Using cmd As New SqlCommand(
                "INSERT dbo.TblPartyLink(PartyID,TreeID,ControlTreeID,PartyType,IsCurrent,SaveUser,SaveDate,SaveTime,Del) " &
                "VALUES(@party,@tree,@control,@type,1,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0)", connection, tx)
            cmd.Parameters.Add("@party", SqlDbType.BigInt).Value = partyID
            cmd.Parameters.Add("@tree", SqlDbType.BigInt).Value = treeID
            cmd.Parameters.Add("@control", SqlDbType.BigInt).Value = controlTreeID
            cmd.Parameters.Add("@type", SqlDbType.NVarChar, 20).Value = If(partyType, "")
            cmd.Parameters.Add("@user", SqlDbType.BigInt).Value = user
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>استدعاء مزامن بعد حفظ البطاقة: تسجيل/تعطيل حسب معرف الحساب الجديد.</summary>
    Friend Shared Sub SyncSlotWithin(connection As SqlConnection, tx As SqlTransaction,
                                     partyID As Long, partyType As String, oldTreeID As Long, newTreeID As Long, user As Long)
        ' The old account is retired only when it really changes. Example: old 300 and new 300
        ' does nothing here, while old 300 and new 0 only retires.
        If oldTreeID > 0 AndAlso oldTreeID <> newTreeID Then RetireLeafWithin(connection, tx, partyID, oldTreeID, user)
        ' A new account is registered or reactivated. A 0 means the slot was cleared.
        If newTreeID > 0 Then EnsureLinkWithin(connection, tx, partyID, newTreeID, partyType, user)
    End Sub

    ''' <summary>
    ''' The probe runs on the caller's connection and transaction, so it works while a local
    ''' transaction is open.
    ''' </summary>
    Friend Shared Function LinkTableExists(connection As SqlConnection, tx As SqlTransaction) As Boolean
        Using cmd As New SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.TblPartyLink',N'U') IS NULL THEN 0 ELSE 1 END", connection, tx)
            Return Convert.ToInt32(cmd.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
        End Using
    End Function

    Friend Shared Sub EnsureLinkWithin(connection As SqlConnection, tx As SqlTransaction,
                                       partyID As Long, treeID As Long, partyType As String, user As Long)
        Dim existingParty As Long = 0
        Dim existingCurrent As Boolean = False
        Dim existingPartyName As String = ""
        ' Any live link on the account, current or not, is read and locked. The LEFT JOIN keeps
        ' the row, with an empty name, even if the party card is missing.
        Using cmd As New SqlCommand(
                "SELECT TOP(1) l.PartyID, CONVERT(bit,l.IsCurrent), ISNULL(p.PartyName,N'') " &
                "FROM dbo.TblPartyLink l WITH (UPDLOCK,HOLDLOCK) LEFT JOIN dbo.TblParty p ON p.PartyID=l.PartyID " &
                "WHERE l.TreeID=@tree AND l.Del=0", connection, tx)
            cmd.Parameters.Add("@tree", SqlDbType.BigInt).Value = treeID
            Using reader = cmd.ExecuteReader()
                If reader.Read() Then
                    existingParty = Convert.ToInt64(reader(0), CultureInfo.InvariantCulture)
                    existingCurrent = Convert.ToBoolean(reader(1), CultureInfo.InvariantCulture)
                    existingPartyName = Convert.ToString(reader(2), CultureInfo.InvariantCulture)
                End If
            End Using
        End Using

        ' Ownership of an account never transfers. A link from another party blocks, even when it
        ' is historical.
        If existingParty > 0 AndAlso existingParty <> partyID Then
            Throw New SilaPartyLinkException("LEAF_OWNED", "الحساب مرتبط بالبطاقة «" & existingPartyName & "»؛ ملكية الحساب لا تُنقل.")
        End If

        ' The control is the deepest ancestor registered for this party type, or 0 if none exists.
        Dim controlID = NearestControlWithin(connection, tx, treeID, partyType)
        ' If the party already owns the link and it is current, nothing changes, and its
        ' ControlTreeID is not refreshed. If it is historical, the other current link of the same
        ' kind is retired and this one is reactivated with the freshly resolved control.
        If existingParty = partyID Then
            If Not existingCurrent Then
                RetireCurrentOfKind(connection, tx, partyID, partyType, controlID, treeID, user)
                Using cmd As New SqlCommand(
                        "UPDATE dbo.TblPartyLink SET IsCurrent=1, ControlTreeID=@control, EditUser=@user, " &
                        "EditDate=CONVERT(date,GETDATE()), EditTime=CONVERT(time(7),GETDATE()) " &
                        "WHERE PartyID=@party AND TreeID=@tree AND Del=0", connection, tx)
                    cmd.Parameters.Add("@control", SqlDbType.BigInt).Value = controlID
                    cmd.Parameters.Add("@user", SqlDbType.BigInt).Value = user
                    cmd.Parameters.Add("@party", SqlDbType.BigInt).Value = partyID
                    cmd.Parameters.Add("@tree", SqlDbType.BigInt).Value = treeID
                    cmd.ExecuteNonQuery()
                End Using
            End If
            Return
        End If

        ' Without any link, the party's current link of the same type and control is retired
        ' first, so only one remains current.
        RetireCurrentOfKind(connection, tx, partyID, partyType, controlID, treeID, user)
        InsertLink(connection, tx, partyID, treeID, controlID, partyType, user)
    End Sub

    ''' <summary>
    ''' Keeps at most one current link per party, type and control. exceptTreeID spares the account
    ''' being made current. Example: with current link 300 and 310 being activated, 300 becomes
    ''' historical.
    ''' </summary>
    Private Shared Sub RetireCurrentOfKind(connection As SqlConnection, tx As SqlTransaction,
                                           partyID As Long, partyType As String, controlTreeID As Long,
                                           exceptTreeID As Long, user As Long)
        Using cmd As New SqlCommand(
                "UPDATE dbo.TblPartyLink SET IsCurrent=0, EditUser=@user, EditDate=CONVERT(date,GETDATE()), EditTime=CONVERT(time(7),GETDATE()) " &
                "WHERE PartyID=@party AND PartyType=@type AND ControlTreeID=@control AND IsCurrent=1 AND Del=0 AND TreeID<>@except",
                connection, tx)
            cmd.Parameters.Add("@user", SqlDbType.BigInt).Value = user
            cmd.Parameters.Add("@party", SqlDbType.BigInt).Value = partyID
            cmd.Parameters.Add("@type", SqlDbType.NVarChar, 20).Value = If(partyType, "")
            cmd.Parameters.Add("@control", SqlDbType.BigInt).Value = controlTreeID
            cmd.Parameters.Add("@except", SqlDbType.BigInt).Value = exceptTreeID
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Only IsCurrent is cleared, so the row stays as history and older entries still show their
    ''' owner. A link that is already historical is unaffected.
    ''' </summary>
    Friend Shared Sub RetireLeafWithin(connection As SqlConnection, tx As SqlTransaction, partyID As Long, treeID As Long, user As Long)
        Using cmd As New SqlCommand(
                "UPDATE dbo.TblPartyLink SET IsCurrent=0, EditUser=@user, EditDate=CONVERT(date,GETDATE()), EditTime=CONVERT(time(7),GETDATE()) " &
                "WHERE PartyID=@party AND TreeID=@tree AND IsCurrent=1 AND Del=0", connection, tx)
            cmd.Parameters.Add("@user", SqlDbType.BigInt).Value = user
            cmd.Parameters.Add("@party", SqlDbType.BigInt).Value = partyID
            cmd.Parameters.Add("@tree", SqlDbType.BigInt).Value = treeID
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Friend Shared Sub SoftDeleteLinksWithin(connection As SqlConnection, tx As SqlTransaction, partyID As Long, user As Long)
        ' A database without the link table makes this a no-op.
        If Not LinkTableExists(connection, tx) Then Return
        ' Every live link of the party becomes deleted and non-current, which removes them from
        ' all readers here, since each one filters on Del=0.
        Using cmd As New SqlCommand(
                "UPDATE dbo.TblPartyLink SET IsCurrent=0, Del=1, DeleteUser=@user, DeleteDate=CONVERT(date,GETDATE()), DeleteTime=CONVERT(time(7),GETDATE()) " &
                "WHERE PartyID=@party AND Del=0", connection, tx)
            cmd.Parameters.Add("@user", SqlDbType.BigInt).Value = user
            cmd.Parameters.Add("@party", SqlDbType.BigInt).Value = partyID
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Returns 0 when the control table is absent. Otherwise it returns the deepest ancestor
    ''' control of the given type, excluding the account itself. Example: a leaf under Customer
    ''' controls at levels 2 and 3 resolves to the level-3 control.
    ''' </summary>
    Friend Shared Function NearestControlWithin(connection As SqlConnection, tx As SqlTransaction, treeID As Long, partyType As String) As Long
        Using cmd As New SqlCommand(
                "IF OBJECT_ID(N'dbo.TblSubLedgerControl',N'U') IS NULL SELECT CONVERT(bigint,0) " &
                "ELSE SELECT ISNULL((SELECT TOP(1) c.TreeID FROM dbo.ViewTree v " &
                "JOIN dbo.TblSubLedgerControl c ON ISNULL(c.Del,0)=0 AND c.PartyType=@type " &
                "AND c.TreeID IN (v.TreeID_1,v.TreeID_2,v.TreeID_3,v.TreeID_4,v.TreeID_5,v.TreeID_6,v.TreeID_7,v.TreeID_8,v.TreeID_9,v.TreeID_10) " &
                "AND c.TreeID<>v.TreeID JOIN dbo.TblTree ct ON ct.TreeID=c.TreeID WHERE v.TreeID=@tree ORDER BY ISNULL(ct.TreeLevel,0) DESC),0)",
                connection, tx)
            cmd.Parameters.Add("@type", SqlDbType.NVarChar, 20).Value = If(partyType, "")
            cmd.Parameters.Add("@tree", SqlDbType.BigInt).Value = treeID
            Dim value = cmd.ExecuteScalar()
            Return If(value Is Nothing OrElse IsDBNull(value), 0, Convert.ToInt64(value, CultureInfo.InvariantCulture))
        End Using
    End Function

#End Region

#Region "ترقية بيانات قديمة"

    ''' <summary>
    ''' نص SQL ينقل الروابط الجارية لحساب سابق إلى الحساب الذي ترحّلت إليه قيوده،
    ''' شرط ألّا يملك الحساب الهدف رابطًا (فلا يُكسر تفرّد الرابط). لا يفعل شيئًا عند غياب الجدول.
    ''' </summary>
    Public Shared Function MoveLeafSql(fromTreeID As Long, toTreeID As Long) As String
        ' Both ids are formatted invariantly so they are spliced into the script as plain
        ' integers.
        Dim sqlFrom = fromTreeID.ToString(CultureInfo.InvariantCulture)
        Dim sqlTo = toTreeID.ToString(CultureInfo.InvariantCulture)
        ' The batch runs only if the link table exists and the target has no live link, otherwise
        ' it does nothing. Current links on the source are made historical, captured through
        ' OUTPUT, and re-inserted as current on the target. Example: party 7 current on 300 moving
        ' to 310 leaves 300 historical and 310 current for party 7.
        Return "IF OBJECT_ID(N'dbo.TblPartyLink',N'U') IS NOT NULL AND NOT EXISTS(SELECT 1 FROM dbo.TblPartyLink WHERE TreeID=" & sqlTo & " AND Del=0) " &
               "BEGIN DECLARE @moved TABLE(PartyID bigint, ControlTreeID bigint, PartyType nvarchar(20)); " &
               "UPDATE dbo.TblPartyLink SET IsCurrent=0, EditDate=CONVERT(date,GETDATE()), EditTime=CONVERT(time(7),GETDATE()) " &
               "OUTPUT DELETED.PartyID, DELETED.ControlTreeID, DELETED.PartyType INTO @moved " &
               "WHERE TreeID=" & sqlFrom & " AND IsCurrent=1 AND Del=0; " &
               "INSERT dbo.TblPartyLink(PartyID,TreeID,ControlTreeID,PartyType,IsCurrent,SaveDate,SaveTime,Del) " &
               "SELECT PartyID," & sqlTo & ",ControlTreeID,PartyType,1,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0 FROM @moved; END"
    End Function

#End Region

End Class
