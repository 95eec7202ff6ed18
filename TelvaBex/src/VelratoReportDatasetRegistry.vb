''' <summary>سجل موصولات مصادر البيانات — يجمع المزوّدات النشطة ويقدّم الكتالوج والـ Describe.</summary>
Friend NotInheritable Class VelratoReportDatasetRegistry
    ''' <summary>
    ''' The providers are created once and shared. Their order sets the order of the catalog and
    ''' decides which provider Find returns first if two share an Id.
    ''' </summary>
    Private Shared ReadOnly Providers As SilaReportDatasetProvider() = {New SilaInvoiceHeadersProvider(), New SilaInvoiceLinesProvider(), New SilaReceiptsProvider(), New SilaTrialBalanceProvider(), New SilaAccountStatementProvider(), New SilaReportAccountBalancesProvider(), New SilaJournalLinesProvider(), New VelratoItemStockProvider()}

    Private Sub New()
    End Sub

    Public Shared Function Find(datasetId As String) As SilaReportDatasetProvider
        ' A blank or unknown id returns Nothing.
        If String.IsNullOrWhiteSpace(datasetId) Then Return Nothing
        For Each p In Providers
            If String.Equals(p.Id, datasetId, StringComparison.Ordinal) Then Return p
        Next
        Return Nothing
    End Function

    Public Shared Function Catalog(ctx As VelratoReportStudioContext) As List(Of SilaReportDatasetMetadata)
        Dim l As New List(Of SilaReportDatasetMetadata)()
        For Each p In Providers
            ' A Nothing context yields an empty catalog. Only providers whose report flag the
            ' context allows are described.
            If ctx IsNot Nothing AndAlso ctx.ReportAllowed(p.ReportFlag) Then l.Add(p.Describe(ctx))
        Next
        Return l
    End Function
End Class
