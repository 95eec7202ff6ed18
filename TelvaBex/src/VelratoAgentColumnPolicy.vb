' Decides how numeric DataTable columns may be treated: it matches debit, credit and balance
' columns by normalized name, refuses totals for identifier, rate and running-balance columns, and
' condenses an account statement into opening, totals and closing figures. Normalize feeds every
' name comparison, and FindColumn uses it to pick columns. IsStatement gates Summarize, and
' DescribeStatement turns that result into Arabic text. IsSummable also consults
' CatalogNeverTotal, which reads enabled report-catalog column definitions from SQL Server and
' caches them in shared fields for ten minutes per connection string.
Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Statement-aware column semantics for business AI guidance and checks.
''' Column aggregation remains explicit in the report catalog; balance-like columns are never blindly summable.
''' </summary>
Public NotInheritable Class VelratoAgentColumnPolicy

    ''' <summary>
    ''' Entries must already be in normalized form, because lookups compare Normalize output with
    ''' Array.IndexOf, which is exact and case-sensitive; an entry with capitals, spaces or
    ''' underscores would never match.
    ''' </summary>
    Private Shared ReadOnly DebitNames As String() = {"مدين", "المدين", "مدينعليه", "debit"}
    Private Shared ReadOnly CreditNames As String() = {"دائن", "الدائن", "دائنله", "credit"}
    Private Shared ReadOnly BalanceNames As String() = {"الرصيد", "رصيد", "الرصيدالجاري", "runningbalance", "balance", "melsavel"}
    Private Shared ReadOnly NeverSum As String() = {"سعرالصرف", "currsarf", "rate", "كود", "code", "باركود", "barcode", "الرقمالالي", "م"}

    ''' <summary>
    ''' Guards the three cache fields below, which are written together so a cached set is only
    ''' returned for the connection and time it was loaded for.
    ''' </summary>
    Private Shared ReadOnly _syncRoot As New Object()
    ''' <summary>
    ''' MinValue makes the first age check exceed ten minutes, forcing a load.
    ''' </summary>
    Private Shared _catalogAt As DateTime = DateTime.MinValue
    Private Shared _catalogConnection As String = ""
    Private Shared _catalogNever As HashSet(Of String)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Lowercases invariantly, strips Arabic tatweel and diacritic marks, whitespace, slashes,
    ''' backslashes, underscores, hyphens and dots, then folds hamza and madda alef forms to bare
    ''' alef; "Running_Balance" and "running balance" both become "runningbalance", and Nothing
    ''' gives "".
    ''' </summary>
    Public Shared Function Normalize(name As String) As String
        Return Regex.Replace((If(name, "")).ToLowerInvariant(), "[ـً-ْ\s/\\_\-\.]", "").
            Replace("أ", "ا").Replace("إ", "ا").Replace("آ", "ا")
    End Function

    ''' <summary>
    ''' Short, Byte and other numeric types return False, so such columns are never matched or
    ''' totalled.
    ''' </summary>
    Public Shared Function IsNumeric(column As DataColumn) As Boolean
        Dim t = column.DataType
        Return t Is GetType(Decimal) OrElse t Is GetType(Double) OrElse t Is GetType(Single) OrElse
               t Is GetType(Integer) OrElse t Is GetType(Long)
    End Function

    ''' <summary>
    ''' Takes the first numeric column in table order whose normalized name is listed; a text column
    ''' with a matching name is skipped, and a null table or no match gives Nothing.
    ''' </summary>
    Private Shared Function FindColumn(table As DataTable, names As String()) As DataColumn
        If table Is Nothing Then Return Nothing
        For Each c As DataColumn In table.Columns
            If Not IsNumeric(c) Then Continue For
            If Array.IndexOf(names, Normalize(c.ColumnName)) >= 0 Then Return c
        Next
        Return Nothing
    End Function

    Public Shared Function DebitColumn(table As DataTable) As DataColumn
        Return FindColumn(table, DebitNames)
    End Function

    Public Shared Function CreditColumn(table As DataTable) As DataColumn
        Return FindColumn(table, CreditNames)
    End Function

    Public Shared Function BalanceColumn(table As DataTable) As DataColumn
        Return FindColumn(table, BalanceNames)
    End Function

    ''' <summary>
    ''' Requires rows, at least one DateTime column, and numeric debit, credit and balance columns
    ''' found by name.
    ''' </summary>
    Public Shared Function IsStatement(table As DataTable) As Boolean
        If table Is Nothing OrElse table.Rows.Count = 0 Then Return False
        Return table.Columns.Cast(Of DataColumn)().Any(Function(c) c.DataType Is GetType(DateTime)) AndAlso
               DebitColumn(table) IsNot Nothing AndAlso
               CreditColumn(table) IsNot Nothing AndAlso
               BalanceColumn(table) IsNot Nothing
    End Function

    Public Shared Function IsSummable(table As DataTable, column As DataColumn) As Boolean
        If column Is Nothing OrElse Not IsNumeric(column) Then Return False
        ' A column is totalled only when its ExtendedProperties entry "VelratoAggregate" is
        ' exactly "sum" (ordinal, case-sensitive). Every later check can only refuse.
        If Not If(TryCast(column.ExtendedProperties("VelratoAggregate"), String), "").Equals("sum", StringComparison.Ordinal) Then Return False
        Dim n = Normalize(column.ColumnName)
        Dim en As String = column.ColumnName.ToLowerInvariant()
        ' Tested on the raw lowercased name, so "InvoiceNo" ends with "no" and is refused, while
        ' "Invoice No." keeps its dot and passes this test.
        If en.EndsWith("id") OrElse en.EndsWith("no") OrElse en.Contains("num") OrElse en.Contains("رقم") Then Return False
        If Array.IndexOf(NeverSum, n) >= 0 Then Return False
        ' A balance-named column is refused only when the same table also has debit and credit
        ' columns, making it a running balance beside movements.
        If Array.IndexOf(BalanceNames, n) >= 0 AndAlso DebitColumn(table) IsNot Nothing AndAlso CreditColumn(table) IsNot Nothing Then Return False
        Dim never As HashSet(Of String) = CatalogNeverTotal()
        ' Catalog-listed names are refused unless they are debit or credit names, so the catalog
        ' cannot block totalling movements.
        If never IsNot Nothing AndAlso never.Contains(n) AndAlso Array.IndexOf(DebitNames, n) < 0 AndAlso Array.IndexOf(CreditNames, n) < 0 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' FromDate and ToDate hold yyyy-MM-dd text, empty when no row has a date; Movements counts
    ''' rows that are not previous-balance lines.
    ''' </summary>
    Public NotInheritable Class StatementFigures
        Public Property Account As String = ""
        Public Property FromDate As String = ""
        Public Property ToDate As String = ""
        Public Property Opening As Decimal
        Public Property Debit As Decimal
        Public Property Credit As Decimal
        Public Property Closing As Decimal
        Public Property Movements As Integer
    End Class

    ''' <summary>
    ''' Returns Nothing for anything IsStatement rejects. Debit, credit and movement totals skip
    ''' rows whose document-type text contains the previous-balance marker, while the date range
    ''' spans every row with a non-null date.
    ''' </summary>
    Public Shared Function Summarize(table As DataTable) As StatementFigures
        If Not IsStatement(table) Then Return Nothing
        Dim debitCol As DataColumn = DebitColumn(table)
        Dim creditCol As DataColumn = CreditColumn(table)
        Dim balanceCol As DataColumn = BalanceColumn(table)
        ' First cannot throw, because IsStatement already required a DateTime column.
        Dim dateCol As DataColumn = table.Columns.Cast(Of DataColumn)().First(Function(c) c.DataType Is GetType(DateTime))
        Dim typeCol As DataColumn = table.Columns.Cast(Of DataColumn)().FirstOrDefault(Function(c) Normalize(c.ColumnName) = "نوعالمستند")
        Dim accountCol As DataColumn = table.Columns.Cast(Of DataColumn)().FirstOrDefault(Function(c) Normalize(c.ColumnName) = "اسمالحساب")

        Dim r As New StatementFigures()
        Dim firstRow As Boolean = True
        Dim firstDate As DateTime = DateTime.MaxValue
        Dim lastDate As DateTime = DateTime.MinValue

        For Each row As DataRow In table.Rows
            Dim deb As Decimal = ToDec(row(debitCol))
            Dim crd As Decimal = ToDec(row(creditCol))
            Dim bal As Decimal = ToDec(row(balanceCol))
            Dim isBalanceLine As Boolean = (typeCol IsNot Nothing) AndAlso Convert.ToString(row(typeCol), CultureInfo.InvariantCulture).Contains("رصيد سابق")

            ' Only the first row sets Opening: debit 100, credit 0 and balance 1,100 give 1,000. A
            ' previous-balance line in a later row is left out of the totals but never sets
            ' Opening.
            If firstRow Then
                'أول سطر بياني (غير سطر الرصيد السابق) بدون فتح صريح لا يحمل رصيد الفتتاح ضمنيًا في عموده
                r.Opening = If(isBalanceLine, bal, bal - deb + crd)
                firstRow = False
            End If

            If row(dateCol) IsNot DBNull.Value Then
                Dim d As DateTime = Convert.ToDateTime(row(dateCol), CultureInfo.InvariantCulture)
                If d < firstDate Then firstDate = d
                If d > lastDate Then lastDate = d
            End If

            If Not isBalanceLine Then
                r.Debit += deb
                r.Credit += crd
                r.Movements += 1
                ' When no movement row supplies the account, for example a table holding only a
                ' previous-balance line, the fallback below reads row 0.
                If r.Account = "" AndAlso accountCol IsNot Nothing Then r.Account = SilaTreeResolver.OneLine(Convert.ToString(row(accountCol), CultureInfo.InvariantCulture))
            End If
        Next

        If r.Account = "" AndAlso accountCol IsNot Nothing AndAlso table.Rows.Count > 0 Then
            r.Account = SilaTreeResolver.OneLine(Convert.ToString(table.Rows(0)(accountCol), CultureInfo.InvariantCulture))
        End If
        'الرصيد الختامي = رصيد أول المدة مضافًا إليه المدين ومطروحًا منه الدائن
        r.Closing = r.Opening + r.Debit - r.Credit
        ' When every date is null, firstDate stays MaxValue and lastDate MinValue, so both strings
        ' stay empty.
        If firstDate <= lastDate Then
            r.FromDate = firstDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            r.ToDate = lastDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        End If
        Return r
    End Function

    Public Shared Function DescribeStatement(figures As StatementFigures) As String
        If figures Is Nothing Then Return ""
        ' A positive closing is labelled as the debit side and a negative one as the credit side;
        ' zero gets no label.
        Dim sign As String = If(figures.Closing > 0, " (مدين/عليه)", If(figures.Closing < 0, " (دائن/له)", ""))
        Return "ملخص الكشف (من كل الصفوف): رصيد أول المدة = " & Money(figures.Opening) &
               "، مجموع المدين = " & Money(figures.Debit) & "، مجموع الدائن = " & Money(figures.Credit) &
               "، الرصيد الختامي = " & Money(figures.Closing) & sign &
               "، عدد الحركات = " & figures.Movements.ToString(CultureInfo.InvariantCulture) &
               If(figures.FromDate = "", "", "، من " & figures.FromDate & " إلى " & figures.ToDate) & "." & vbLf &
               "[رصيد الحساب في نهاية الفترة هو «الرصيد الختامي» أعلاه. عمود الرصيد رصيد جارٍ لكل سطر: لا تجمعه ولا تأخذ منه مجموعًا.]"
    End Function

    ''' <summary>
    ''' Uses group separators, up to three decimals and invariant culture, so 1234.5 gives
    ''' "1,234.5".
    ''' </summary>
    Public Shared Function Money(value As Decimal) As String
        Return value.ToString("#,##0.###", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Null, DBNull and values Convert.ToDecimal rejects become 0, so a bad cell counts as zero
    ''' instead of stopping Summarize.
    ''' </summary>
    Private Shared Function ToDec(value As Object) As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0
        Try
            Return Convert.ToDecimal(value, CultureInfo.InvariantCulture)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Collects normalized keys and captions of catalog columns not flagged total, minus any name
    ''' flagged total elsewhere. Returns Nothing when the connection string is unavailable, the
    ''' catalog table is absent, loading fails or no name qualifies.
    ''' </summary>
    Friend Shared Function CatalogNeverTotal() As HashSet(Of String)
        Dim connection As String = ""
        Try
            connection = SilaSqlExecutor.GetConnectionString()
        Catch
        End Try
        ' Returns before the cache is touched, so an empty connection string is never cached.
        If connection = "" Then Return Nothing

        SyncLock _syncRoot
            ' A cached Nothing is returned too, so a failed load is not retried until ten minutes
            ' pass or the connection string changes.
            If String.Equals(_catalogConnection, connection, StringComparison.Ordinal) AndAlso
               (DateTime.UtcNow - _catalogAt).TotalMinutes < 10 Then Return _catalogNever
        End SyncLock

        ' The query runs outside the lock, so callers arriving after expiry may each load;
        ' whichever finishes last sets the cache.
        Dim loaded As HashSet(Of String) = Nothing
        Try
            Using sql As New SqlClient.SqlConnection(connection)
                sql.Open()
                ' When the catalog table is missing the batch yields no result set, Read returns
                ' False, and the result is Nothing.
                Using cmd As New SqlClient.SqlCommand(
                    "IF OBJECT_ID(N'sila_web.ReportCatalog',N'U') IS NOT NULL SELECT Columns FROM sila_web.ReportCatalog WHERE Enabled=1", sql)
                    cmd.CommandTimeout = 15
                    Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader()
                        Dim sums As New HashSet(Of String)(StringComparer.Ordinal)
                        Dim totals As New HashSet(Of String)(StringComparer.Ordinal)
                        While dr.Read()
                            Dim columns As Newtonsoft.Json.Linq.JArray = Nothing
                            Try
                                ' A Columns value that is not a JSON array skips that row instead
                                ' of failing the whole load.
                                columns = Newtonsoft.Json.Linq.JArray.Parse(Convert.ToString(dr(0), CultureInfo.InvariantCulture))
                            Catch
                                Continue While
                            End Try
                            For Each token In columns
                                Dim definition = TryCast(token, Newtonsoft.Json.Linq.JObject)
                                If definition Is Nothing Then Continue For
                                ' A missing or null total flag counts as False.
                                Dim isTotal As Boolean = definition.Value(Of Boolean?)("total").GetValueOrDefault(False)
                                For Each key In New String() {definition.Value(Of String)("key"), definition.Value(Of String)("caption")}
                                    If Not String.IsNullOrWhiteSpace(key) Then
                                        If isTotal Then totals.Add(Normalize(key)) Else sums.Add(Normalize(key))
                                    End If
                                Next
                            Next
                        End While
                        If sums.Count > 0 Then loaded = New HashSet(Of String)(sums.Where(Function(n) Not totals.Contains(n)), StringComparer.Ordinal)
                    End Using
                End Using
            End Using
        Catch
            ' Any connection, query or reader failure gives Nothing, which is still cached below.
            loaded = Nothing
        End Try

        SyncLock _syncRoot
            _catalogNever = loaded
            _catalogAt = DateTime.UtcNow
            _catalogConnection = connection
        End SyncLock
        Return loaded
    End Function

End Class
