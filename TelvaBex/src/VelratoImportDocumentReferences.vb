' Loads reference data from the database in the constructor and then turns free text from an
' import into record IDs using those in-memory lists. The loaded data covers currencies (with
' rates and names), cost centers, projects, project items and work orders. Each lookup goes
' through ById, which returns 0 when the text cannot be resolved to exactly one record. All
' queries run on the caller's connection and transaction, so the object must be built while both
' are open. Suggest returns the single closest candidate name for text that did not resolve.
Imports System.Data.SqlClient

Friend NotInheritable Class VelratoImportDocumentReferences
    Public ReadOnly Currencies As Dictionary(Of String, Long)
    ''' <summary>
    ''' Keyed by CurrID from the currency query below. A repeated ID overwrites the earlier value,
    ''' and a NULL rate is stored as 0.
    ''' </summary>
    Public ReadOnly CurrencyRates As New Dictionary(Of Long, Decimal)
    Public ReadOnly CurrencyNames As New Dictionary(Of Long, String)
    Public ReadOnly CostCenters As List(Of Tuple(Of Long, String))
    Public ReadOnly Projects As New List(Of Tuple(Of Long, String, String))
    Public ReadOnly ProjectItems As New List(Of Tuple(Of Long, Long, String, String))
    Public ReadOnly WorkOrders As New List(Of Tuple(Of Long, String, Integer))

    Public Sub New(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction)
        Me.Currencies = SilaImportNewItemSupport.LoadCurrencies(connection, transaction)
        ' A NULL Del counts as not deleted, so only rows explicitly marked 1 are skipped.
        Using cmd = New SqlCommand("SELECT CurrID,ISNULL(CurrSarf,0),ISNULL(CurrName,N'') FROM dbo.TblCurrency WHERE ISNULL(Del,0)<>1", connection, transaction), rd = cmd.ExecuteReader()
            While rd.Read()
                Dim ID As Long = Convert.ToInt64(rd.GetValue(0), System.Globalization.CultureInfo.InvariantCulture)
                Me.CurrencyRates(ID) = Convert.ToDecimal(rd.GetValue(1), System.Globalization.CultureInfo.InvariantCulture)
                Me.CurrencyNames(ID) = Convert.ToString(rd.GetValue(2), System.Globalization.CultureInfo.InvariantCulture)
            End While
        End Using
        Me.CostCenters = VelratoTreeImportProfile.LoadCostCenters(connection, transaction)

        ' OBJECT_ID guards the query and EXEC runs it, so the batch still compiles when the table
        ' is absent. In that case no result set comes back, FieldCount is 0 and the list stays
        ' empty. The doubled quotes inside the EXEC string become empty-string literals.
        Using cmd = New SqlCommand("IF OBJECT_ID(N'dbo.TblProject',N'U') IS NOT NULL EXEC(N'SELECT ProjectID,ISNULL(ProjectName,N''''),ISNULL(ProjectNo,N'''') FROM dbo.TblProject WHERE Del=0')", connection, transaction), rd = cmd.ExecuteReader()
            If rd.FieldCount > 0 Then
                While rd.Read()
                    Me.Projects.Add(Tuple.Create(Convert.ToInt64(rd.GetValue(0), System.Globalization.CultureInfo.InvariantCulture), Convert.ToString(rd.GetValue(1), System.Globalization.CultureInfo.InvariantCulture), Convert.ToString(rd.GetValue(2), System.Globalization.CultureInfo.InvariantCulture)))
                End While
            End If
        End Using

        Using cmd = New SqlCommand("IF OBJECT_ID(N'dbo.TblProjectItem',N'U') IS NOT NULL EXEC(N'SELECT ProjectItemID,ProjectID,ISNULL(ItemName,N''''),ISNULL(CONVERT(nvarchar(50),ItemNo),N'''') FROM dbo.TblProjectItem WHERE Del=0')", connection, transaction), rd = cmd.ExecuteReader()
            If rd.FieldCount > 0 Then
                While rd.Read()
                    Me.ProjectItems.Add(Tuple.Create(Convert.ToInt64(rd.GetValue(0), System.Globalization.CultureInfo.InvariantCulture), Convert.ToInt64(rd.GetValue(1), System.Globalization.CultureInfo.InvariantCulture), Convert.ToString(rd.GetValue(2), System.Globalization.CultureInfo.InvariantCulture), Convert.ToString(rd.GetValue(3), System.Globalization.CultureInfo.InvariantCulture)))
                End While
            End If
        End Using
        ' Only rows with DocumentType 7777 are loaded. Item3 keeps the state that WorkOrder
        ' checks.
        Using cmd = New SqlCommand("SELECT GarmetraAmalID,ISNULL(GarmetraAmalName,N''),ISNULL(GarmetraAmalState,0) FROM dbo.TblGarmetraAmal WHERE ISNULL(Del,0)<>1 AND DocumentType=7777", connection, transaction), rd = cmd.ExecuteReader()
            While rd.Read()
                Me.WorkOrders.Add(Tuple.Create(Convert.ToInt64(rd.GetValue(0), System.Globalization.CultureInfo.InvariantCulture), Convert.ToString(rd.GetValue(1), System.Globalization.CultureInfo.InvariantCulture), Convert.ToInt32(rd.GetValue(2), System.Globalization.CultureInfo.InvariantCulture)))
            End While
        End Using
    End Sub

    Private Shared Function SameText(ByVal left As String, ByVal right As String) As Boolean
        Return SilaImportTextNormalizer.KeyOf(left) = SilaImportTextNormalizer.KeyOf(right)
    End Function

    ''' <summary>
    ''' Resolves in three steps and stops at the first hit. First, a split numeric code that is an
    ''' existing ID is returned. Next, the whole cleaned text is parsed as an integer and returned
    ''' if that ID exists. Last, a normalized name match is tried. A number that is not a known ID
    ''' falls through to the name match instead of failing.
    ''' </summary>
    Private Shared Function ById(Of T)(ByVal items As IEnumerable(Of T), ByVal idOf As Func(Of T, Long), ByVal namesOf As Func(Of T, IEnumerable(Of String)), ByVal text As String) As Long
        Dim value As String = SilaImportTextNormalizer.Clean(text)
        If value = "" Then Return 0
        Dim code As String = Nothing
        Dim name As String = Nothing
        Dim parsedID As Long
        If SilaImportTextNormalizer.SplitNumberAndName(value, code, name) AndAlso Long.TryParse(code, parsedID) AndAlso items.Any(Function(i) idOf(i) = parsedID) Then Return parsedID
        If VelratoImportValueParser.TryParseInteger(value, parsedID) AndAlso items.Any(Function(i) idOf(i) = parsedID) Then Return parsedID
        ' Distinct makes one record count once even when several of its names match, such as a
        ' project whose name and number are both the text. Two different records matching gives
        ' two entries and the result is 0 (ambiguous). Blank names are skipped so they never
        ' match.
        Dim matches = items.Where(Function(i) namesOf(i).Any(Function(n) n <> "" AndAlso SameText(n, value))).Select(idOf).Distinct().ToList()
        Return If(matches.Count = 1, matches(0), 0)
    End Function

    Public Function CostCenter(ByVal text As String) As Long
        Return ById(Me.CostCenters, Function(c) c.Item1, Function(c) New String() {c.Item2}, text)
    End Function

    Public Function Project(ByVal text As String) As Long
        Return ById(Me.Projects, Function(p) p.Item1, Function(p) New String() {p.Item2, p.Item3}, text)
    End Function

    Public Function ProjectItem(ByVal projectID As Long, ByVal text As String) As Long
        ' Only items of the given project are searched, so the project ID must be resolved first.
        ' An unresolved project passes 0 and matches only items whose ProjectID is 0.
        Return ById(Me.ProjectItems.Where(Function(i) i.Item2 = projectID), Function(i) i.Item1, Function(i) New String() {i.Item3, i.Item4}, text)
    End Function

    Public Function WorkOrder(ByVal text As String, ByRef stopped As Boolean) As Long
        Dim wo As Long = ById(Me.WorkOrders, Function(w) w.Item1, Function(w) New String() {w.Item2}, text)
        ' First cannot fail here, because ById only returns IDs taken from WorkOrders. stopped is
        ' False whenever nothing resolved.
        stopped = wo > 0 AndAlso Me.WorkOrders.First(Function(w) w.Item1 = wo).Item3 = 3
        Return wo
    End Function

    Public Function Suggest(ByVal names As IEnumerable(Of String), ByVal text As String) As String
        ' Asks for at most one candidate and returns an empty string when there is none.
        Dim matches = SilaImportSimilarity.Suggest(SilaImportTextNormalizer.Clean(text), names, 1)
        Return If(matches.Count = 0, "", matches(0))
    End Function
End Class
