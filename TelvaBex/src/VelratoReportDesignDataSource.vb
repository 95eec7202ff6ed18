' Builds the data behind the report designer's preview. Build looks the report name up in the
' field catalog and picks a query path by its QueryKind. That path loads the newest saved document
' of the given document type as sample rows, or falls back to a schema-only table.
' SaveLayoutWithoutDesignSource is the counterpart used when saving a layout: it detaches those
' sample tables so they are not written into the layout. ColumnNames turns a DesignSource into the
' list of names the designer panel shows.
Imports System.Globalization
Imports System.IO

Friend NotInheritable Class VelratoReportDesignDataSource

    Private Sub New()
    End Sub

    ' دمج دليل المكشاف مع عينة صف حقيقية لواحد من التقارير القائمة على الجداول داخل محرّر
    ' التقارير. يستخدم الدليل الثابت وحده لأي اسم غير معروف أو في حالة الفشل، فلا يُضعف
    ' الدليل بل يبقى الاحتياط.
    Public NotInheritable Class DesignSource
        ''' <summary>
        ''' Stays Nothing when the report is unknown, when its QueryKind matches no case, or when
        ''' loading fails; callers such as ColumnNames must allow for that.
        ''' </summary>
        Public Property Table As DataTable
        Public Property HasRealRow As Boolean
        Public Property StatusText As String = ""
    End Class

    ''' <summary>
    ''' The result always comes back and is never Nothing. Any exception from the catalog lookup,
    ''' the queries or the voucher load is turned into the catch-branch state instead of reaching
    ''' the designer.
    ''' </summary>
    Public Shared Function Build(reportName As String, documentType As Integer) As DesignSource
        Dim result As New DesignSource()
        Try
            Dim info = SilaReportFieldCatalog.FindReport(reportName)
            ' An unknown report returns the defaults: Table Nothing, HasRealRow False and an empty
            ' StatusText.
            If info Is Nothing Then Return result
            Select Case info.QueryKind
                Case "invoice"
                    ' The last argument marks the document word as feminine, so FillFrom makes its
                    ' participle and verb agree with it.
                    FillFrom(result, InvoiceQueries(documentType), "فاتورة", True)
                Case "esal"
                    FillFrom(result, EsalQueries(documentType, False), "إيصال", False)
                Case "hajez"
                    FillFrom(result, EsalQueries(documentType, True), "إيصال حجز", False)
                Case "financialvoucher"
                    FillFinancialVoucher(result, documentType)
                Case "lab"
                    ' Lab reports never query the database; they get only the fixed empty column
                    ' set.
                    result.Table = LabResultsSchema()
                    result.StatusText = "أعمدة نتائج المختبر (بلا صفوف)."
            End Select
        Catch ex As Exception
            ' Clears anything a branch had already assigned, so a partly filled result is never
            ' shown alongside the failure message.
            result.Table = Nothing
            result.HasRealRow = False
            result.StatusText = "تعذّر تحميل أعمدة المعاينة؛ يبقى الدليل متاحًا بأسماء الكتالوج."
        End Try
        Return result
    End Function

    Private Shared Sub FillFinancialVoucher(result As DesignSource, documentType As Integer)
        Dim latest = VelratoReadOnlyDataLoader.ExecuteScalar("SELECT TOP(1) FinancialTxnID FROM dbo.TblFinancialTxn WHERE DocumentType=" _
                & documentType.ToString(CultureInfo.InvariantCulture) & " AND ISNULL(Del,0)=0 ORDER BY FinancialTxnID DESC", 15)
        If latest IsNot Nothing AndAlso Not Convert.IsDBNull(latest) Then
            ' Loads the newest voucher by id through the print service itself, so the preview
            ' columns match what that service prints.
            Using report = VelratoFinancialVoucherPrintService.Load(VelratoReadOnlyDataLoader.CaptureCompanySource(), documentType, Convert.ToInt64(latest, CultureInfo.InvariantCulture), False)
                ' Copies the table so the result no longer depends on the report's own DataSource
                ' object, which the report disposes at End Using. If the DataSource is not a
                ' DataTable, the cast throws, and Build's catch handles it.
                result.Table = CType(report.DataSource, DataTable).Copy()
            End Using
        Else
            result.Table = VelratoFinancialVoucherPrintService.DataSchema()
        End If
        ' Derived from the rows actually present rather than from whether an id was found, so a
        ' loaded voucher with no rows still counts as having no real row.
        result.HasRealRow = result.Table.Rows.Count > 0
        result.StatusText = If(result.HasRealRow, "المعاينة بسند محفوظ في هذا الدفتر (قراءة فقط).", "أعمدة السند المالي؛ لا يوجد سند محفوظ للمعاينة بعد.")
    End Sub

    Private Shared Function InvoiceQueries(documentType As Integer) As QueryPair
        Return New QueryPair() With _
        { _
            .LatestIdSql = "SELECT TOP (1) FatoraID FROM TblFatora WHERE DocumentType=" & documentType.ToString(CultureInfo.InvariantCulture) & " AND ISNULL(Del,0)<>1 AND ISNULL(DocumentWait,0)<>1 ORDER BY IDNumber DESC", _
            .Builder = Function(id) SilaFatoraPrintQueryBuilder.BuildFatoraPrintQuery("", id, documentType, "AND (HideRow=0 OR HideRow IS NULL)", True) _
        }
    End Function

    ''' <summary>
    ''' Each builder returns a query for exactly one document id. The same documentType is also
    ''' filtered again in that query, so an id from another document type yields no rows.
    ''' </summary>
    Friend Shared Function EsalQueries(documentType As Integer, hajez As Boolean) As QueryPair
        Dim dtNumText = documentType.ToString(CultureInfo.InvariantCulture)
        ' Each subquery correlates with the outer alias a. Both builder variants therefore keep
        ' TblEsal aliased as a.
        Dim enrich = "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_ma) AS TreeName_ma, " _
                   & "(SELECT TreeNum + '-' + TreeName FROM TblTree WHERE TreeID=a.TreeID_da) AS TreeName_da, " _
                   & "(SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID_ma) AS TreeCostName_ma, " _
                   & "(SELECT TreeCostName FROM TblTreeCost WHERE TreeCostID=a.TreeCostID_da) AS TreeCostName_da, " _
                   & "(SELECT ProjectName FROM TblProject WHERE ProjectID=a.ProjectID) AS ProjectName, " _
                   & "(SELECT BranchName FROM TblBranch WHERE BranchID=a.BranchID) AS BranchName"
        Return New QueryPair() With {
            .LatestIdSql = "SELECT TOP (1) EsalID FROM TblEsal WHERE DocumentType=" & dtNumText & " AND ISNULL(Del,0)<>1 AND ISNULL(DocumentWait,0)<>1 ORDER BY IDNumber DESC",
            .Builder = Function(id As Long)
                           Dim idText = id.ToString(CultureInfo.InvariantCulture)
                           ' Reservation receipts skip the TblSheet join and the
                           ' __VelratoReceiptType column that plain receipts get.
                           If hajez Then Return "SELECT *, " & enrich & " FROM TblEsal a WHERE EsalID=" & idText & " AND DocumentType=" & dtNumText
                           ' Because of the inner join, a receipt whose DocumentType has no
                           ' matching TblSheet row yields zero rows, which sends FillFrom to its
                           ' fallback query.
                           Return "SELECT " & enrich & ", s.DocumentType AS __VelratoReceiptType, a.* FROM TblEsal a INNER JOIN TblSheet s ON s.SheetID=a.DocumentType WHERE a.EsalID=" & idText & " AND a.DocumentType=" & dtNumText
                       End Function
        }
    End Function

    Private Shared Sub FillFrom(result As DesignSource, queries As QueryPair, documentWord As String, feminine As Boolean)
        Dim latest = VelratoReadOnlyDataLoader.ExecuteScalar(queries.LatestIdSql, 15)
        Dim recordId As Long = -1
        ' Example: a scalar of 42 gives recordId 42. No row (Nothing) or a NULL id (DBNull) keeps
        ' -1, and the builder is then called with -1 directly.
        If latest IsNot Nothing AndAlso Not Convert.IsDBNull(latest) Then recordId = Convert.ToInt64(latest, CultureInfo.InvariantCulture)
        Dim table = VelratoReadOnlyDataLoader.ExecuteDataTable(queries.Builder(recordId), 20)
        ' إذا تعذّر قصّ الصف من قاعدة جاهزة، نسقط إلى نتيجة الإرجاع الافتراضي.
        If recordId > 0 AndAlso table.Rows.Count = 0 Then table = VelratoReadOnlyDataLoader.ExecuteDataTable(queries.Builder(-1), 20)
        result.Table = table
        result.HasRealRow = table.Rows.Count > 0
        Dim tail = If(feminine, "محفوظة", "محفوظ")
        result.StatusText = If(result.HasRealRow, "المعاينة بآخر " & documentWord & " " & tail & " في هذا الدفتر (قراءة فقط).", "لا " & If(feminine, "توجد", "يوجد") & " " & documentWord & " " & tail & " في هذا الدفتر بعد؛ تظهر الأعمدة بلا قيم.")
    End Sub

    ''' <summary>
    ''' The column order and types here are what lab report layouts bind against. Renaming or
    ''' retyping a column changes the names the designer offers.
    ''' </summary>
    Friend Shared Function LabResultsSchema() As DataTable
        Dim table As New DataTable("Results")
        table.Columns.Add("GroupOrder", GetType(Integer))
        table.Columns.Add("GroupName", GetType(String))
        table.Columns.Add("FieldLabel", GetType(String))
        table.Columns.Add("ValueText", GetType(String))
        table.Columns.Add("UnitLabel", GetType(String))
        table.Columns.Add("ExpectedText", GetType(String))
        table.Columns.Add("CategoryOrder", GetType(Integer))
        table.Columns.Add("CategoryName", GetType(String))
        table.Columns.Add("FlagText", GetType(String))
        table.Columns.Add("NoteText", GetType(String))
        table.Columns.Add("CategoryNote", GetType(String))
        table.Columns.Add("IsAbnormal", GetType(Boolean))
        table.Columns.Add("IsSingle", GetType(Boolean))
        table.Columns.Add("LastOfTest", GetType(Boolean))
        Return table
    End Function

    ' يكتب قالب التصميم مع تعطيل مسارات البيانات التي دُمِجت لأجل المعاينة؛ حتى لا تُحفظ
    ' أعمدة البيانات الحية داخل ملف التقرير وتُفسد التقرير الفعلي. ثم تُستعاد حتى لا تتأثر
    ' بقية معاينة التصميم.
    Friend Shared Sub SaveLayoutWithoutDesignSource(report As DevExpress.XtraReports.UI.XtraReport, target As Stream)
        If report Is Nothing Then Throw New ArgumentNullException("report")
        If target Is Nothing Then Throw New ArgumentNullException("target")
        Dim holders As New List(Of DevExpress.XtraReports.UI.XtraReportBase)()
        ' Gathers the report itself and every nested DetailReportBand, so that a sample table
        ' bound at any depth is detached.
        CollectSourceHolders(report, holders)
        Dim sources As New List(Of KeyValuePair(Of DevExpress.XtraReports.UI.XtraReportBase, Object))()
        For Each holder In holders
            Dim bound = holder.DataSource
            ' Only DataTable and DataSet bindings are removed; any other kind of data source stays
            ' on its holder and is saved with the layout.
            If TypeOf bound Is DataTable OrElse TypeOf bound Is DataSet Then _
                sources.Add(New KeyValuePair(Of DevExpress.XtraReports.UI.XtraReportBase, Object)(holder, bound))
        Next
        ' All sources are cleared before saving starts, because a single SaveLayoutToXml call
        ' writes every nested band at once.
        For Each entry In sources
            entry.Key.DataSource = Nothing
        Next
        Try
            report.SaveLayoutToXml(target)
        Finally
            For Each entry In sources
                entry.Key.DataSource = entry.Value
            Next
        End Try
    End Sub

    Private Shared Sub CollectSourceHolders(owner As DevExpress.XtraReports.UI.XtraReportBase, holders As List(Of DevExpress.XtraReports.UI.XtraReportBase))
        ' Owner is added before its children, giving a depth-first order. Bands that are not
        ' DetailReportBand are not searched further.
        holders.Add(owner)
        For Each band As DevExpress.XtraReports.UI.Band In owner.Bands
            Dim detail = TryCast(band, DevExpress.XtraReports.UI.DetailReportBand)
            If detail IsNot Nothing Then CollectSourceHolders(detail, holders)
        Next
    End Sub

    ' Plain names the designer side panel lists, empty for a missing/empty source.
    Public Shared Function ColumnNames(source As DesignSource) As IList(Of String)
        If source Is Nothing OrElse source.Table Is Nothing Then Return New List(Of String)()
        ' Names come back in the table's column order, as a new list each call.
        Return source.Table.Columns.Cast(Of DataColumn)().[Select](Function(column) column.ColumnName).ToList()
    End Function

    ' A query pair: the SQL that finds the latest saved document (highest IDNumber), and a
    ' builder that renders a single-row query for one document.
    Friend NotInheritable Class QueryPair
        ''' <summary>
        ''' Should return a single id column; FillFrom reads only the first value and treats NULL or
        ''' no row as -1.
        ''' </summary>
        Public LatestIdSql As String
        Public Builder As Func(Of Long, String)
    End Class

End Class
