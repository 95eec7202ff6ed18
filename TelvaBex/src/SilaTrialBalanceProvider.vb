' Declares a trial-balance dataset that appears in the catalogue but cannot run. Describe returns
' metadata with Implemented set to False and only date parameters. Load rejects every request with
' an Unavailable result and reads nothing from the context, the definition or the database.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Threading
Imports ZaldaTor.Core

''' <summary>
''' ميزان المراجعة معطّل في هذه الشريحة لأنّ خدمة LoadScoped الأصلية ليست
''' حدّ صلاحية، ويجب استخراج محوّل ميزان بنطاق فرع/مركز تكلفة/اكتمال مالي
''' معتمد قبل تشغيله من الاستوديو.
''' </summary>
Friend NotInheritable Class SilaTrialBalanceProvider
    Inherits SilaReportDatasetProvider

    Public Overrides ReadOnly Property Id As String
        Get
            Return "trial_balance"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportFlag As String
        Get
            Return "BarMezanAlmoraja"
        End Get
    End Property

    Public Overrides Function Describe(ByVal ctx As VelratoReportStudioContext) As SilaReportDatasetMetadata
        ' The grain describes per-account rows after aggregation, but no measures or dimensions
        ' are published. Only date_from and date_to appear as parameters.
        Dim metadata As New SilaReportDatasetMetadata() With {
            .DatasetId = Id,
            .Title = "ميزان المراجعة",
            .Grain = "حساب (TreeID) بعد التجميع الأصيل",
            .Description = "غير مطبّق في هذه الشريحة: خدمة LoadScoped الأصلية ليست حد صلاحية، ويجب استخراج محوّل ميزان بنطاق فرع/مركز تكلفة/اكتمال مالي معتمد قبل تشغيله من الاستوديو.",
            .Implemented = False}
        metadata.Params.Add(New SilaReportFieldMetadata() With {.Key = "date_from", .Caption = "من تاريخ", .Type = "date"})
        metadata.Params.Add(New SilaReportFieldMetadata() With {.Key = "date_to", .Caption = "إلى تاريخ", .Type = "date"})
        Return metadata
    End Function

    Public Overrides Function Load(ByVal ctx As VelratoReportStudioContext, ByVal definition As VelratoReportDefinition, ByVal resolvedPeriod As KeyValuePair(Of Date, Date), ByVal token As CancellationToken, ByVal errors As List(Of String)) As SilaReportProviderResult
        ' Permission is not checked first. Every caller, allowed or not, gets the same Unavailable
        ' failure, and the token, period and errors list are left untouched.
        Return SilaReportProviderResult.Failed(SilaReportProviderState.Unavailable, "موفّر ميزان المراجعة غير مطبّق بعد؛ مغلق حتى استخراج محوّل النطاق المعتمد.")
    End Function

End Class
