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
Partial Public Class FrmVelratoStudio
    Inherits DevExpress.XtraEditors.XtraForm

    Private Const SettingKey As String = "Software\Velrato Technology\TelvaBex\ReportStudio"
    Private Const SplitterSetting As String = "StudioSplitter"
    Friend Const SpeakerUser As String = "أنت"
    Friend Const SpeakerVelrato As String = "سيلا AI"

    Private context As VelratoReportStudioContext
    Private brain As ISilaStudioBrain
    ''' <summary>
    ''' The factory is ReadOnly but brain is not, so the brain instance can be replaced after
    ''' construction while the way of creating one stays fixed.
    ''' </summary>
    Private ReadOnly brainFactory As Func(Of ISilaStudioBrain)
    Private ReadOnly hostless As Boolean
    Private requestCancel As CancellationTokenSource
    Private loading As Boolean
    Private busy As Boolean
    Private loadFailure As Exception
    Private capabilities As JObject
    Private freeQueryAvailable As Boolean
    Private whatsAppAllowed As Boolean
    Private currentDefinition As JObject
    Private currentRun As VelratoReportRunResult
    Private resultTable As DataTable
    Private rendered As VelratoReportStudioRendered
    Private reportId As Long
    Private revision As Long
    Private lastFailure As String
    ''' <summary>
    ''' Nullable, so any reader must handle Nothing before using the date.
    ''' </summary>
    Private fiscalYearStart As Date?

    Private components As ComponentModel.IContainer
    ''' <summary>
    ''' Assigning a WithEvents field detaches its Handles handlers from the old control and
    ''' attaches them to the new one. Replacing a control through these fields keeps its event
    ''' wiring.
    ''' </summary>
    Friend WithEvents HeaderLabel As LabelControl, DescriptionLabel As LabelControl
    Friend WithEvents Body As Panel
    Friend WithEvents MainSplit As SplitContainerControl
    Friend WithEvents ConversationGroup As GroupControl
    Friend WithEvents ConversationGrid As GridControl, ConversationView As GridView
    Friend WithEvents ConversationTextColumn As GridColumn, ConversationMemoEdit As RepositoryItemMemoEdit
    Friend WithEvents StepIcons As DevExpress.Utils.SvgImageCollection, StepsList As DevExpress.XtraEditors.ImageListBoxControl
    Friend WithEvents ChoicesPanel As TableLayoutPanel
    ''' <summary>
    ''' Four choice buttons give a fixed number of visible choice slots.
    ''' </summary>
    Friend WithEvents ChoiceButton1 As SimpleButton, ChoiceButton2 As SimpleButton, ChoiceButton3 As SimpleButton, ChoiceButton4 As SimpleButton
    Friend WithEvents AiReasonLabel As LabelControl
    Friend WithEvents PromptPanel As TableLayoutPanel
    Friend WithEvents PromptBox As MemoEdit, SendButton As SimpleButton, StopButton As SimpleButton
    Friend WithEvents SuggestionsPanel As TableLayoutPanel
    Friend WithEvents SuggestionButton1 As SimpleButton, SuggestionButton2 As SimpleButton, SuggestionButton3 As SimpleButton, SuggestionButton4 As SimpleButton
    Friend WithEvents ResultHost As Panel
    Friend WithEvents ResultHeader As TableLayoutPanel
    Friend WithEvents ResultTitleLabel As LabelControl, BadgeLabel As LabelControl, ReconciliationLabel As LabelControl
    Friend WithEvents Tabs As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents ResultPage As DevExpress.XtraTab.XtraTabPage, PivotPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ChartPage As DevExpress.XtraTab.XtraTabPage, ExplainPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents QueryPage As DevExpress.XtraTab.XtraTabPage, LibraryPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ReadyPage As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents ParametersGroup As GroupControl
    Friend WithEvents ParametersTable As TableLayoutPanel
    Friend WithEvents PeriodLabel As LabelControl, PeriodBox As ComboBoxEdit
    Friend WithEvents FromLabel As LabelControl, FromDate As DateEdit
    Friend WithEvents ToLabel As LabelControl, ToDate As DateEdit
    Friend WithEvents ParamsGrid As GridControl, ParamsView As GridView
    Friend WithEvents ParamNameColumn As GridColumn, ParamValueColumn As GridColumn
    Friend WithEvents ParamPickerEdit As RepositoryItemButtonEdit, ParamDateEdit As RepositoryItemDateEdit
    Friend WithEvents ResultGrid As GridControl, ResultView As GridView
    Friend WithEvents EmptyHintLabel As LabelControl
    Friend WithEvents DeliveryGroup As GroupControl
    Friend WithEvents DeliveryTable As TableLayoutPanel
    Friend WithEvents AccountPickButton As SimpleButton, AccountValueLabel As LabelControl
    Friend WithEvents PhoneLabel As LabelControl, PhoneBox As TextEdit, MessageLabel As LabelControl, SendMessageBox As TextEdit
    Friend WithEvents DeliveryStatusLabel As LabelControl, SendWhatsAppButton As SimpleButton
    Friend WithEvents PivotOptions As TableLayoutPanel, PivotResetButton As SimpleButton, PivotHintLabel As LabelControl
    Friend WithEvents ResultPivot As PivotGridControl
    Friend WithEvents ChartOptions As TableLayoutPanel
    Friend WithEvents ChartTypeLabel As LabelControl, ChartTypeBox As ComboBoxEdit
    Friend WithEvents ChartCategoryLabel As LabelControl, ChartCategoryBox As LookUpEdit
    Friend WithEvents ChartValuesLabel As LabelControl, ChartValuesBox As CheckedComboBoxEdit
    Friend WithEvents ChartNoteLabel As LabelControl, ResultChart As ChartControl
    Friend WithEvents ExplainBox As MemoEdit, QueryBox As MemoEdit
    Friend WithEvents QueryCommands As FlowLayoutPanel, QueryCopyButton As SimpleButton, QuerySaveButton As SimpleButton
    Friend WithEvents LibraryOptions As TableLayoutPanel
    Friend WithEvents LibrarySearchLabel As LabelControl, LibrarySearchBox As TextEdit
    Friend WithEvents LibrarySourceLabel As LabelControl, LibrarySourceBox As ComboBoxEdit
    Friend WithEvents LibraryFavouritesOnly As CheckEdit, LibraryGrid As GridControl, LibraryView As GridView
    Friend WithEvents LibraryTitleColumn As GridColumn, LibraryRevisionColumn As GridColumn, LibrarySourceColumn As GridColumn
    Friend WithEvents LibraryScopeColumn As GridColumn, LibraryFavouriteColumn As GridColumn
    Friend WithEvents LibraryCommands As FlowLayoutPanel
    Friend WithEvents LibraryRefreshButton As SimpleButton, LibraryOpenButton As SimpleButton, FavouriteButton As SimpleButton, ShareButton As SimpleButton
    Friend WithEvents RevisionLabel As LabelControl, RevisionsBox As ComboBoxEdit, RestoreButton As SimpleButton
    Friend WithEvents ReadyGrid As GridControl, ReadyView As GridView
    Friend WithEvents ReadyGroupColumn As GridColumn, ReadyTitleColumn As GridColumn, ReadyNoteColumn As GridColumn
    Friend WithEvents ReadyHintLabel As LabelControl
    Friend WithEvents Commands As FlowLayoutPanel
    Friend WithEvents NewReportButton As SimpleButton, RunButton As SimpleButton, SaveButton As SimpleButton
    Friend WithEvents PdfButton As SimpleButton, ExcelButton As SimpleButton, WhatsAppButton As SimpleButton
    Friend WithEvents TemplatesButton As SimpleButton, CloseButton As SimpleButton
    Friend WithEvents StatusLabel As LabelControl

    Private conversationRows As DataTable
    Private pendingChoices As JArray
    ''' <summary>
    ''' No more than four steps are meant to be shown at once.
    ''' </summary>
    Private Const MaxShownSteps As Integer = 4
    Friend Const BadgeOfficial As String = "تقرير سيلا رسمي"
    Friend Const BadgeVerified As String = "من بيانات سيلا الموثقة"
    Friend Const BadgeFree As String = "تحليل حر"
    Private totalsJson As JObject
    ''' <summary>
    ''' Limits how many rows go to the chart. Together with ChartSeriesCap, one chart holds at
    ''' most 200 x 8 = 1600 points.
    ''' </summary>
    Private Const ChartRowCap As Integer = 200
    Private Const ChartSeriesCap As Integer = 8
    Private chartBinding As Boolean
    Private libraryRows As DataTable
    Private libraryBinding As Boolean
    Private libraryLoaded As Boolean
    Private favoriteRequest As Guid
    Private readyRows As DataTable
    Private parameterRows As DataTable
    Private parameterSource As JObject
    ''' <summary>
    ''' An Integer counter. If it is bumped on every rebind, work that started under an older
    ''' value can tell that it is stale.
    ''' </summary>
    Private parameterBindingVersion As Integer
    Private parametersShown As Boolean
    Private sendAccountId As String
    Private sendRun As Guid
    Private sendHash As String
    ''' <summary>
    ''' Four entries, matching the four SuggestionButton fields. Adding an entry without a
    ''' matching button leaves it with no button to show it.
    ''' </summary>
    Private Shared ReadOnly DefaultSuggestions As String() = {"مبيعات هذا الشهر حسب الصنف", "مقبوضات ومدفوعات الشهر الماضي", "أرصدة العملاء", "أكثر 10 أصناف مبيعًا هذه السنة"}
    ''' <summary>
    ''' Lower-case keys. Any string compared against these must use the same spelling and case.
    ''' </summary>
    Private Shared ReadOnly ChartTypes As String() = {"bar", "line", "pie"}

    ''' <summary>
    ''' Friend, so it can be set only from inside this assembly. It has the shape of a run: a
    ''' JObject in, an VelratoReportRunResult out.
    ''' </summary>
    Friend Property TestRunner As Func(Of JObject, VelratoReportRunResult)

End Class
