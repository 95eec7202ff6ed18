' Declares an account-statement dataset that can be listed but never run. Describe publishes
' metadata with Implemented set to False and two date parameters, and Load turns down every
' request without building or running a query.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Threading
Imports ZaldaTor.Core

''' <summary>
''' كشف الحساب معطّل في هذه الشريحة: يحتاج استعلام الكشف الأصيل من
''' FrmTreeHaraka عبر SilaAccountStatementQueryScope بنطاقه الكامل.
''' </summary>
Friend NotInheritable Class SilaAccountStatementProvider
    Inherits SilaReportDatasetProvider

    Public Overrides ReadOnly Property Id As String
        Get
            Return "account_statement"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportFlag As String
        Get
            Return "BarTreeHaraka"
        End Get
    End Property

    Public Overrides Function Describe(ByVal ctx As VelratoReportStudioContext) As SilaReportDatasetMetadata
        ' Implemented = False marks the dataset as not runnable. The date parameters are still
        ' listed, so its intended inputs appear in the catalogue.
        Dim metadata As New SilaReportDatasetMetadata() With {
            .DatasetId = Id,
            .Title = "كشف حساب",
            .Grain = "سطر قيد (TblQaid.IDNumber)",
            .Description = "غير مطبّق في هذه الشريحة: يحتاج استعلام الكشف الأصيل من FrmTreeHaraka عبر SilaAccountStatementQueryScope بنطاقه الكامل.",
            .Implemented = False}
        metadata.Params.Add(New SilaReportFieldMetadata() With {.Key = "date_from", .Caption = "من تاريخ", .Type = "date"})
        metadata.Params.Add(New SilaReportFieldMetadata() With {.Key = "date_to", .Caption = "إلى تاريخ", .Type = "date"})
        Return metadata
    End Function

    Public Overrides Function Load(ByVal ctx As VelratoReportStudioContext, ByVal definition As VelratoReportDefinition, ByVal resolvedPeriod As KeyValuePair(Of Date, Date), ByVal token As CancellationToken, ByVal errors As List(Of String)) As SilaReportProviderResult
        ' Every argument is ignored, including the report flag. The state is Unavailable rather
        ' than Denied or Invalid, so callers see a dataset that is not built yet, not a permission
        ' or input error.
        Return SilaReportProviderResult.Failed(SilaReportProviderState.Unavailable, "موفّر كشف الحساب غير مطبّق بعد.")
    End Function

End Class
