' Manages a standalone SQL Server table of supplier price agreements: it lists them with supplier,
' item, unit and currency names, saves and soft-deletes them, and picks the agreed price for a
' purchase line. Methods that take a connection string open their own connection, while
' SchemaReady and AgreedPrice run on the caller's connection and transaction. Load, Save and
' AgreedPrice first check that the table exists, so a database without it gives an empty list, an
' error or no price instead of a SQL failure. Save validates through Validate, rejects an exact
' duplicate, and inserts or updates inside one transaction, while Delete only flags rows.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary> خدمة بسيطة لاتفاقيات أسعار الموردين (جدول مستقل غير مرتبط بالتقييم). </summary>
Public NotInheritable Class VelratoSupplierPriceListService
    ''' <summary>
    ''' Private constructor, so the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' OBJECT_ID with type 'U' is null when no user table of that name exists, so this returns
    ''' False on a database that lacks the table. Load, Save and AgreedPrice all call it before
    ''' touching the table.
    ''' </summary>
    Public Shared Function SchemaReady(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        Return SilaOrderWorkflowSql.ToInt(
            SilaOrderWorkflowSql.Scalar(connection, transaction, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblSupplierPriceList',N'U') IS NULL THEN 0 ELSE 1 END")) = 1
    End Function

    ''' <summary>
    ''' Returns agreement rows with display names and a State of 0 (current), 1 (not started) or 2
    ''' (expired), relative to onDate or today. With activeOnly, only rows whose period covers that
    ''' day are returned.
    ''' </summary>
    Public Shared Function Load(connectionString As String, Optional activeOnly As Boolean = False,
                                Optional onDate As Date? = Nothing) As DataTable
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' Returning the EmptyList shape lets a bound grid keep the same columns when the table
            ' is missing.
            If Not SchemaReady(connection, Nothing) Then Return EmptyList()
            ' The time part is dropped, so the State test and the activeOnly filter both work on
            ' whole days.
            Dim d As Date = If(onDate, Date.Today).Date
            ' When the agreement has no UnitID, the OUTER APPLY supplies a fallback name: the
            ' item's lowest-UnitID unit whose UnitKmia is 1 or null. For example, a ToDate of
            ' yesterday gives State 2, and a FromDate of tomorrow gives State 1.
            Dim dt As DataTable = SilaOrderWorkflowSql.Query(connection, Nothing,
                "SELECT p.ID,p.SupplierTreeID,ISNULL(t.TreeName,N'') AS SupplierName," &
                "p.ItemID,ISNULL(i.ItemName,N'') AS ItemName," &
                "ISNULL(p.UnitID,0) AS UnitID,COALESCE(u.UnitName,bu.UnitName,N'') AS UnitName," &
                "p.Price,ISNULL(p.CurrID,0) AS CurrID,COALESCE(c.CurrName,N'عملة الأساس') AS CurrName," &
                "p.MinQty,p.FromDate,p.ToDate,ISNULL(p.Note,N'') AS Note," &
                "CASE WHEN p.ToDate IS NOT NULL AND p.ToDate<@today THEN 2 " &
                "WHEN p.FromDate IS NOT NULL AND p.FromDate>@today THEN 1 ELSE 0 END AS State " &
                "FROM dbo.TblSupplierPriceList p " &
                "LEFT JOIN dbo.TblTree t ON t.TreeID=p.SupplierTreeID " &
                "LEFT JOIN dbo.TblItem i ON i.ItemID=p.ItemID " &
                "LEFT JOIN dbo.TblUnity u ON u.UnitID=p.UnitID " &
                "OUTER APPLY (SELECT TOP(1) x.UnitName FROM dbo.TblUnity x WHERE x.ItemID=p.ItemID AND ISNULL(x.UnitKmia,1)=1 ORDER BY x.UnitID) bu " &
                "LEFT JOIN dbo.TblCurrency c ON c.CurrID=p.CurrID " &
                "WHERE p.Del=0" & If(activeOnly,
                    " AND (p.FromDate IS NULL OR p.FromDate<=@today) AND (p.ToDate IS NULL OR p.ToDate>=@today)", "") &
                " ORDER BY t.TreeName,i.ItemName,p.MinQty", "@today", d)
            ' The caption column is added after the query, and each row's caption is then filled
            ' in from its State value.
            dt.Columns.Add("StateCaption", GetType(String))
            For Each r As DataRow In dt.Rows
                Select Case SilaOrderWorkflowSql.ToInt(r("State"))
                    Case 1 : r("StateCaption") = "لم تبدأ"
                    Case 2 : r("StateCaption") = "منتهية"
                    Case Else : r("StateCaption") = "سارية"
                End Select
            Next
            Return dt
        End Using
    End Function

    ''' <summary>
    ''' Builds a table with the same column names as Load plus StateCaption, for callers that need a
    ''' list before the agreement table exists.
    ''' </summary>
    Public Shared Function EmptyList() As DataTable
        Dim dt As New DataTable() With {.Locale = CultureInfo.InvariantCulture}
        For Each c In {"ID", "SupplierTreeID", "ItemID", "UnitID", "CurrID"}
            dt.Columns.Add(c, GetType(Long))
        Next
        For Each c In {"SupplierName", "ItemName", "UnitName", "CurrName", "Note", "StateCaption"}
            dt.Columns.Add(c, GetType(String))
        Next
        dt.Columns.Add("Price", GetType(Decimal))
        dt.Columns.Add("MinQty", GetType(Decimal))
        dt.Columns.Add("FromDate", GetType(Date))
        dt.Columns.Add("ToDate", GetType(Date))
        dt.Columns.Add("State", GetType(Integer))
        Return dt
    End Function

    ''' <summary>
    ''' Lists an item's units with those whose UnitKmia is 1 or null first, then by UnitKmia and
    ''' UnitID.
    ''' </summary>
    Public Shared Function ItemUnits(connectionString As String, itemId As Long) As DataTable
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Return SilaOrderWorkflowSql.Query(connection, Nothing,
                "SELECT UnitID,ISNULL(UnitName,N'') AS UnitName,ISNULL(UnitKmia,1) AS UnitKmia " &
                "FROM dbo.TblUnity WHERE ItemID=@i " &
                "ORDER BY CASE WHEN ISNULL(UnitKmia,1)=1 THEN 0 ELSE 1 END,UnitKmia,UnitID", "@i", itemId)
        End Using
    End Function

    ''' <summary>
    ''' The ISNULL wrapper gives an empty string when no item has that ID, and the result is
    ''' trimmed.
    ''' </summary>
    Public Shared Function ItemName(connectionString As String, itemId As Long) As String
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Return Convert.ToString(SilaOrderWorkflowSql.Scalar(connection, Nothing,
                "SELECT ISNULL((SELECT TOP(1) ItemName FROM dbo.TblItem WHERE ItemID=@i),N'')",
                "@i", itemId), CultureInfo.InvariantCulture).Trim
        End Using
    End Function

    ''' <summary>
    ''' A null Del counts as not deleted, so such currencies are listed.
    ''' </summary>
    Public Shared Function Currencies(connectionString As String) As DataTable
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Return SilaOrderWorkflowSql.Query(connection, Nothing,
                "SELECT CurrID,ISNULL(CurrName,N'') AS CurrName FROM dbo.TblCurrency WHERE ISNULL(Del,0)=0 ORDER BY CurrID")
        End Using
    End Function

    ''' <summary>
    ''' Returns the first failing message, or an empty string when the entry passes, which is the
    ''' signal Save tests for.
    ''' </summary>
    Public Shared Function Validate(entry As SilaSupplierPriceEntry) As String
        If entry Is Nothing Then Return "لا توجد بيانات للحفظ."
        If entry.SupplierTreeID <= 0 Then Return "اختر المورد."
        If entry.ItemID <= 0 Then Return "اختر الصنف."
        If entry.Price < 0 Then Return "السعر لا يكون سالبًا."
        If entry.MinQty < 0 Then Return "الحد الأدنى للكمية لا يكون سالبًا."
        ' Only the day parts are compared, so a one-day agreement with equal start and end dates
        ' is allowed.
        If entry.FromDate IsNot Nothing AndAlso entry.ToDate IsNot Nothing AndAlso
           entry.ToDate.Value.Date < entry.FromDate.Value.Date Then Return "تاريخ النهاية قبل تاريخ البداية."
        Return String.Empty
    End Function

    ''' <summary>
    ''' Validates, rejects a duplicate, then inserts when entry.ID is not positive or updates that
    ''' row otherwise, and returns the agreement ID.
    ''' </summary>
    Public Shared Function Save(connectionString As String, entry As SilaSupplierPriceEntry, actor As Long) As Long
        Dim validation As String = Validate(entry)
        If validation <> String.Empty Then Throw New ArgumentException(validation)
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            If Not SchemaReady(connection, Nothing) Then
                Throw New InvalidOperationException("قاعدة الشركة تحتاج تحديثًا لاتفاقيات الأسعار؛ أعد تسجيل الدخول.")
            End If
            ' UPDLOCK with HOLDLOCK keeps the checked key range locked until Commit. A second
            ' concurrent save of the same combination therefore waits and then sees the first row.
            ' ID<>@id lets an edited row match its own values, and the ISNULL sentinels make an
            ' open start or end equal another open one.
            Using transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted)
                ' اتفاقية واحدة لكل (مورد + صنف + وحدة + حد أدنى + فترة) بدل تراكم سجلات متطابقة.
                Dim dup As Long = SilaOrderWorkflowSql.ToLong(SilaOrderWorkflowSql.Scalar(
                    connection, transaction,
                    "SELECT TOP(1) ID FROM dbo.TblSupplierPriceList WITH(UPDLOCK,HOLDLOCK) " &
                    "WHERE Del=0 AND ID<>@id AND SupplierTreeID=@s AND ItemID=@i " &
                    "AND ISNULL(UnitID,0)=@u AND MinQty=@q " &
                    "AND ISNULL(FromDate,'19000101')=ISNULL(@from,'19000101') " &
                    "AND ISNULL(ToDate,'99991231')=ISNULL(@to,'99991231')",
                    "@id", entry.ID, "@s", entry.SupplierTreeID, "@i", entry.ItemID, "@u", entry.UnitID,
                    "@q", entry.MinQty, "@from", DateOrNull(entry.FromDate), "@to", DateOrNull(entry.ToDate)))
                If dup > 0 Then
                    Throw New ArgumentException("توجد اتفاقية بالمورد والصنف والوحدة والحد الأدنى والفترة نفسها؛ عدّلها بدل إضافة أخرى.")
                End If
                ' The date and the time of day are read from one clock value, so the two saved
                ' parts agree.
                Dim nowDate As DateTime = DateTime.Now
                Dim id As Long = entry.ID
                ' One parameter array serves both the INSERT and the UPDATE. A non-positive unit
                ' or currency is stored as NULL, the price is rounded to 6 decimals and the
                ' quantity to 3, and a blank note becomes NULL.
                Dim p() As Object = {
                    "@s", entry.SupplierTreeID, "@i", entry.ItemID,
                    "@u", If(entry.UnitID > 0, CObj(entry.UnitID), DBNull.Value),
                    "@p", Decimal.Round(entry.Price, 6),
                    "@c", If(entry.CurrID > 0, CObj(entry.CurrID), DBNull.Value),
                    "@q", Decimal.Round(entry.MinQty, 3),
                    "@from", DateOrNull(entry.FromDate), "@to", DateOrNull(entry.ToDate),
                    "@n", If(Not String.IsNullOrWhiteSpace(entry.Note), CObj(entry.Note.Trim), DBNull.Value),
                    "@actor", actor, "@d", nowDate.Date, "@t", nowDate.TimeOfDay, "@id", id}
                ' SCOPE_IDENTITY returns the identity value created by this INSERT in this scope,
                ' which becomes the returned ID.
                If id <= 0 Then
                    id = SilaOrderWorkflowSql.ToLong(SilaOrderWorkflowSql.Scalar(connection, transaction,
                        "INSERT dbo.TblSupplierPriceList(ItemID,UnitID,SupplierTreeID,Price,CurrID,MinQty," &
                        "FromDate,ToDate,Note,SaveUser,SaveDate,SaveTime,Del) " &
                        "VALUES(@i,@u,@s,@p,@c,@q,@from,@to,@n,@actor,@d,@t,0); " &
                        "SELECT CONVERT(bigint,SCOPE_IDENTITY());", p))
                ElseIf SilaOrderWorkflowSql.Execute(connection, transaction,
                    "UPDATE dbo.TblSupplierPriceList SET ItemID=@i,UnitID=@u,SupplierTreeID=@s,Price=@p," &
                    "CurrID=@c,MinQty=@q,FromDate=@from,ToDate=@to,Note=@n,EditUser=@actor,EditDate=@d,EditTime=@t " &
                    "WHERE ID=@id AND Del=0", p) <> 1 Then
                    ' Any count other than one row means the agreement was deleted or is missing.
                    ' Throwing before Commit leaves the transaction uncommitted, and disposing it
                    ' rolls back.
                    Throw New InvalidOperationException("الاتفاقية لم تعد موجودة؛ حدّث السجل.")
                End If
                transaction.Commit()
                Return id
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Soft delete: it only sets Del and the delete audit fields, and an unknown or already deleted
    ''' ID simply updates nothing.
    ''' </summary>
    Public Shared Sub Delete(connectionString As String, id As Long, actor As Long)
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Dim nowDate As DateTime = DateTime.Now
            SilaOrderWorkflowSql.Execute(connection, Nothing,
                "UPDATE dbo.TblSupplierPriceList SET Del=1,DeleteUser=@actor,DeleteDate=@d,DeleteTime=@t " &
                "WHERE ID=@id AND Del=0", "@actor", actor, "@d", nowDate.Date, "@t", nowDate.TimeOfDay, "@id", id)
        End Using
    End Sub

    ''' <summary>
    ''' Strips the time so stored dates and duplicate comparisons are whole days, and maps a missing
    ''' date to DBNull.
    ''' </summary>
    Private Shared Function DateOrNull(value As Date?) As Object
        Return If(value Is Nothing, DBNull.Value, CObj(value.Value.Date))
    End Function

    '''<summary>
    ''' يعيد أفضل سعر اتفاقية نشطة للمورد والصنف ضمن كمية السند، محسوبًا بوحدة السطر وبعملة المستند ومعدل صرفه.
    '''</summary>
    Public Shared Function AgreedPrice(connection As SqlConnection, transaction As SqlTransaction,
                                       supplierTreeId As Long, itemId As Long, lineUnitFactor As Decimal,
                                       baseQty As Decimal, documentCurrId As Long, documentRate As Decimal,
                                       onDate As Date) As Decimal?
        ' Nothing means no agreed price, whether from missing IDs, a missing table or no matching
        ' row.
        If supplierTreeId <= 0 OrElse itemId <= 0 OrElse Not SchemaReady(connection, transaction) Then Return Nothing
        ' Non-positive factors and rates fall back to 1, so the divisions below never divide by
        ' zero.
        Dim factor As Decimal = If(lineUnitFactor <= 0, Decimal.One, lineUnitFactor)
        Dim docRate As Decimal = If(documentRate <= 0, Decimal.One, documentRate)
        ' @base is the currency of the first TblProgSetting row in group 0. Agreements with no
        ' currency, currency 0 or that currency are treated as priced in the base currency.
        Dim rows As DataTable = SilaOrderWorkflowSql.Query(connection, transaction,
            "DECLARE @base bigint=(SELECT TOP(1) CONVERT(bigint,ISNULL(CurrID,0)) " &
            "FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber);" &
            "SELECT p.Price,p.MinQty,CONVERT(decimal(18,6),ISNULL(NULLIF(u.UnitKmia,0),1)) AS UnitFactor," &
            "CASE WHEN p.CurrID IS NULL OR p.CurrID=0 OR p.CurrID=@base THEN 1 ELSE 0 END AS InBase," &
            "ISNULL(p.CurrID,0) AS CurrID " &
            "FROM dbo.TblSupplierPriceList p " &
            "LEFT JOIN dbo.TblUnity u ON u.UnitID=p.UnitID " &
            "WHERE p.Del=0 AND p.SupplierTreeID=@s AND p.ItemID=@i " &
            "AND (p.FromDate IS NULL OR p.FromDate<=@d) AND (p.ToDate IS NULL OR p.ToDate>=@d)",
            "@s", supplierTreeId, "@i", itemId, "@d", onDate.Date)
        Dim result As Decimal? = Nothing
        Dim bestQty As Decimal = Decimal.MinusOne
        For Each r As DataRow In rows.Rows
            Dim convFactor As Decimal = SilaOrderWorkflowSql.ToDec(r("UnitFactor"))
            If convFactor <= 0 Then convFactor = Decimal.One
            ' baseQty is in base units, so dividing by the agreement unit's factor gives the
            ' quantity in that agreement's unit, which is what MinQty is compared against.
            Dim itemQty As Decimal = baseQty / convFactor
            ' شريحة واحدة عند استواء القيم: نأخذ الأعلى وإن تساوى الحد فالأقل سعرًا.
            Dim minQty As Decimal = SilaOrderWorkflowSql.ToDec(r("MinQty"))
            If minQty <= itemQty Then
                ' Price divided by the agreement unit's factor is the price per base unit, and
                ' multiplying by the line's factor later gives the price per line unit.
                Dim unit As Decimal = SilaOrderWorkflowSql.ToDec(r("Price")) / convFactor
                Dim inDoc As Decimal
                ' A price already in the document currency is used as is. A base-currency price is
                ' divided by the document rate.
                If SilaOrderWorkflowSql.ToLong(r("CurrID")) = documentCurrId AndAlso documentCurrId > 0 Then
                    inDoc = unit * factor
                ElseIf SilaOrderWorkflowSql.ToInt(r("InBase")) = 1 Then
                    inDoc = unit * factor / docRate
                Else
                    ' Agreements in any other foreign currency are skipped, since no rate for
                    ' converting them is available here.
                    Continue For
                End If
                ' التنافس بين الاتفاقيات المنطبقة يكون بعملة المستند نفسها، حتى عند اختلاف عملاتها الأساسية.
                inDoc = Decimal.Round(inDoc, 6)
                ' The highest reached MinQty, measured in base units, wins, and a tie goes to the
                ' lower price. bestQty starts at -1 so a MinQty of 0 can qualify.
                Dim minBase As Decimal = minQty * convFactor
                If minBase > bestQty OrElse (minBase = bestQty AndAlso (Not result.HasValue OrElse inDoc < result.Value)) Then
                    result = inDoc : bestQty = minBase
                End If
            End If
        Next
        ' For example, take baseQty 24, line factor 6, rate 4 and a base-currency row with
        ' UnitFactor 12, MinQty 2 and Price 60. Then itemQty is 2, so the row qualifies, and
        ' 60/12*6/4 gives 7.5 with minBase 24. That row beats a MinQty 10 row with UnitFactor 1,
        ' whose minBase is only 10.
        Return result
    End Function
End Class
