' Holds the state shared by a DevExpress studio form that works with an ISilaStudioBrain: the
' brain and the factory that can supply it, a stored load exception, a capabilities JObject with
' feature flags, and the current report id and revision. It also holds chart limits, the tables
' behind the library and ready lists, default prompt strings, and a Friend hook whose run takes a
' JObject and returns a VelratoReportRunResult.
Imports System.Threading
Imports DevExpress.XtraCharts
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraPivotGrid
Imports Newtonsoft.Json.Linq

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FrmSilaStudio
    Inherits DevExpress.XtraEditors.XtraForm

    Private Const SettingKey As String = "Software\Velrato Technology\TelvaBex\ReportStudio"
    Private Const SplitterSetting As String = "StudioSplitter"
    Friend Const SpeakerVelrato As String = "سيلا AI"

    ''' <summary>
    ''' Not ReadOnly, unlike brainFactory, so the brain instance can be replaced after construction
    ''' while the factory stays fixed.
    ''' </summary>
    Private brain As ISilaStudioBrain
    Private ReadOnly brainFactory As Func(Of ISilaStudioBrain)
    Private ReadOnly hostless As Boolean
    Private loadFailure As Exception
    Private capabilities As JObject
    Private freeQueryAvailable As Boolean
    Private whatsAppAllowed As Boolean
    Private reportId As Long
    Private revision As Long
    Private lastFailure As String

    Private components As ComponentModel.IContainer

    ''' <summary>
    ''' These limits are constants, so every use of them changes when this value is edited.
    ''' </summary>
    Private Const MaxShownSteps As Integer = 4
    Private Const ChartRowCap As Integer = 200
    Private Const ChartSeriesCap As Integer = 8
    Private chartBinding As Boolean
    Private libraryRows As DataTable
    Private libraryBinding As Boolean
    Private libraryLoaded As Boolean
    Private favoriteRequest As Guid
    Private readyRows As DataTable
    Private parameterBindingVersion As Integer
    ''' <summary>
    ''' Shared and ReadOnly, so one array serves all instances; ReadOnly fixes only the reference,
    ''' so its elements can still be changed.
    ''' </summary>
    Private Shared ReadOnly DefaultSuggestions As String() = {"مبيعات هذا الشهر حسب الصنف", "مقبوضات ومدفوعات الشهر الماضي", "أرصدة العملاء", "أكثر 10 أصناف مبيعًا هذه السنة"}
    Private Shared ReadOnly ChartTypes As String() = {"bar", "line", "pie"}

    ''' <summary>
    ''' Friend, so it can be set only from inside this assembly. It has the shape of a run: a
    ''' JObject in, an VelratoReportRunResult out.
    ''' </summary>
    Friend Property TestRunner As Func(Of JObject, VelratoReportRunResult)

End Class
