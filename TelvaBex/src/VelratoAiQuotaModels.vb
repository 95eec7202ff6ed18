' Plain data classes for per-client AI spending quotas: settings with daily and monthly USD
' limits, a day's token and cost totals, and a decision object bundling settings, usage, limits,
' month cost and outcome flags. A snapshot derives remaining daily and monthly budget from limits
' and costs, and an exception carries a user-facing message plus a reason code.
Option Strict On
Option Explicit On

Public Class VelratoAiQuotaSettings
    Public Property ClientID As String = ""
    Public Property DailyUsdLimit As Decimal = 0.15D
    Public Property MonthlyUsdLimit As Decimal = 15D
    Public Property LiteOnlyThresholdPercent As Integer = 80
    Public Property IsAiEnabled As Boolean = True
    Public Property CreatedAt As DateTime = DateTime.Now
    Public Property UpdatedAt As DateTime = DateTime.Now
End Class

Public Class VelratoAiDailyUsage
    Public Property ID As Long = 0L
    Public Property ClientID As String = ""
    Public Property UsageDate As Date = Date.Today
    Public Property TotalInputTokens As Long = 0L
    Public Property TotalOutputTokens As Long = 0L
    Public Property TotalCostUsd As Decimal = 0D
    Public Property RequestCount As Integer = 0
    ''' <summary>
    ''' Nullable, so a usage row can hold no last-request time; it starts as Nothing.
    ''' </summary>
    Public Property LastRequestAt As DateTime? = Nothing
    Public Property LastModelUsed As String = ""
    Public Property UpdatedAt As DateTime = DateTime.Now
End Class

Public Class VelratoAiQuotaDecision
    Public Property ClientID As String = ""
    Public Property Settings As VelratoAiQuotaSettings = New VelratoAiQuotaSettings()
    Public Property Usage As VelratoAiDailyUsage = New VelratoAiDailyUsage()
    ''' <summary>
    ''' A new decision permits execution with every restriction flag false, so any restriction must
    ''' be set explicitly.
    ''' </summary>
    Public Property CanExecute As Boolean = True
    Public Property IsLiteOnly As Boolean = False
    Public Property IsBlocked As Boolean = False
    Public Property IsAiDisabled As Boolean = False
    Public Property MessageText As String = ""
    Public Property FailureReason As String = ""
    Public Property Limits As VelratoAiQuotaLimits = New VelratoAiQuotaLimits()
    Public Property MonthCostUsd As Decimal = 0D
End Class

Public Class VelratoAiQuotaLimits
    Public Property Tier As String = "base"
    Public Property DailyUsd As Decimal = 0.5D
    Public Property MonthlyUsd As Decimal = 15D
End Class

Public Class VelratoAiQuotaSnapshot
    Public Property Limits As VelratoAiQuotaLimits = New VelratoAiQuotaLimits()
    Public Property DayCostUsd As Decimal = 0D
    Public Property MonthCostUsd As Decimal = 0D
    Public Property BlockedScope As String = ""

    ''' <summary>
    ''' Clamped at zero, so overspending never yields a negative remainder: with DailyUsd 0.5 and
    ''' DayCostUsd 0.62 the raw -0.12 becomes 0, while a cost of 0.2 gives 0.3.
    ''' </summary>
    Public ReadOnly Property DayRemainingUsd As Decimal
        Get
            Return Math.Max(0D, Limits.DailyUsd - DayCostUsd)
        End Get
    End Property

    ''' <summary>
    ''' Same clamping for the month: MonthlyUsd 15 with MonthCostUsd 16 gives 0, not -1.
    ''' </summary>
    Public ReadOnly Property MonthRemainingUsd As Decimal
        Get
            Return Math.Max(0D, Limits.MonthlyUsd - MonthCostUsd)
        End Get
    End Property
End Class

Public Class VelratoAiQuotaException
    Inherits Exception

    Public Property UserMessage As String = ""
    Public Property ReasonCode As String = ""

    ''' <summary>
    ''' Nothing for either text becomes an empty string, and the message also goes to the base
    ''' constructor so Exception.Message matches UserMessage.
    ''' </summary>
    Public Sub New(userMessage As String, reasonCode As String, Optional innerException As Exception = Nothing)
        MyBase.New(If(userMessage, ""), innerException)
        Me.UserMessage = If(userMessage, "")
        Me.ReasonCode = If(reasonCode, "")
    End Sub
End Class
