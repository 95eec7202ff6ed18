' Holds the outcome of a usage check against a daily request limit and a token limit, with token,
' cost and model figures, as settable properties without logic.
Option Strict On
Option Explicit On
Option Infer Off

Public Class VelratoTelegramUsageLimitResult
    Public Property Allowed As Boolean = True
    Public Property CountBefore As Integer = 0
    Public Property CountAfter As Integer = 0
    ''' <summary>
    ''' Defaults describe unused quota: Remaining equals DailyLimit at 100, and TokensRemaining
    ''' equals TokenLimit, but nothing keeps these pairs in step later.
    ''' </summary>
    Public Property DailyLimit As Integer = 100
    Public Property Remaining As Integer = 100
    Public Property TokenLimit As Long = 500000
    Public Property TokensBefore As Long = 0
    Public Property TokensAfter As Long = 0
    Public Property TokensRemaining As Long = 500000
    Public Property EstimatedTokens As Long = 0
    Public Property ActualTokens As Long = 0
    Public Property CachedTokens As Long = 0
    Public Property ReasoningTokens As Long = 0
    Public Property IsTokenLimit As Boolean = False

    Public Property InputTokens As Long = 0
    Public Property OutputTokens As Long = 0

    Public Property AiRequestCount As Integer = 0

    Public Property EstimatedCostUsd As Decimal = 0D
    Public Property ActualCostUsd As Decimal = 0D
    Public Property TotalCostUsd As Decimal = 0D

    Public Property LastModelName As String = ""
    ''' <summary>
    ''' Taken from the local clock when each instance is constructed.
    ''' </summary>
    Public Property UsageDate As Date = Date.Today

    Public Property Reason As String = ""
End Class
