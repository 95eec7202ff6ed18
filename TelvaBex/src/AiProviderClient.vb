' Collects AI token usage and cost per async flow, so that a caller can total every AI request
' made beneath it. BeginUsageCapture puts a fresh snapshot into an AsyncLocal, AddCapturedUsage
' adds each request's figures to that snapshot, and ConsumeCapturedUsage takes the snapshot out
' and clears the slot. Begin must run before the requests: usage reported while no snapshot is
' installed is discarded.
Imports System.Threading

Public Class SilaAiTokenUsageSnapshot
    Public Property InputTokens As Long
    Public Property OutputTokens As Long
    Public Property CachedTokens As Long
    Public Property ReasoningTokens As Long
    Public Property ActualTokens As Long
    Public Property CostUsd As Decimal
    Public Property EstimatedCostUsd As Decimal
    Public Property ActualCostUsd As Decimal
    Public Property AiRequestCount As Integer
    Public Property LastModelName As String

    ''' <summary>
    ''' LastModelName and the two cost splits are not checked, because the split costs are always
    ''' added to CostUsd as well.
    ''' </summary>
    Public ReadOnly Property HasUsage As Boolean
        Get
            Return InputTokens > 0 OrElse OutputTokens > 0 OrElse CachedTokens > 0 OrElse ReasoningTokens > 0 OrElse ActualTokens > 0 OrElse CostUsd > 0D OrElse AiRequestCount > 0
        End Get
    End Property

    ''' <summary>
    ''' Negative inputs are clamped to zero, so a bad report can't lower the totals; every call
    ''' counts as one request, even when all its figures are zero.
    ''' </summary>
    Public Sub Add(modelName As String, inputTokens As Long, outputTokens As Long, cachedTokens As Long, reasoningTokens As Long, actualTokens As Long, costUsd As Decimal, Optional isProviderActualCost As Boolean = False)
        Dim safeInput = Math.Max(0L, inputTokens)
        Dim safeOutput = Math.Max(0L, outputTokens)
        Dim safeActual = Math.Max(0L, actualTokens)
        ' Without a reported total, ActualTokens is derived: input 100, output 40 and actual 0 add
        ' 140.
        If safeActual <= 0 AndAlso (safeInput + safeOutput) > 0 Then
            safeActual = safeInput + safeOutput
        End If

        Me.InputTokens += safeInput
        Me.OutputTokens += safeOutput
        Me.CachedTokens += Math.Max(0L, cachedTokens)
        Me.ReasoningTokens += Math.Max(0L, reasoningTokens)
        Me.ActualTokens += safeActual
        Dim safeCost = Math.Max(0D, costUsd)
        Me.CostUsd += safeCost
        ' The same cost goes into CostUsd and into exactly one of the two splits, so ActualCostUsd
        ' plus EstimatedCostUsd equals CostUsd.
        If isProviderActualCost Then
            Me.ActualCostUsd += safeCost
        Else
            Me.EstimatedCostUsd += safeCost
        End If
        Me.AiRequestCount += 1

        Dim safeModel = If(modelName, "").Trim
        ' A blank or Nothing model name keeps the previous LastModelName.
        If safeModel <> "" Then Me.LastModelName = safeModel
    End Sub
End Class

Public NotInheritable Class AiProviderClient
    ''' <summary>
    ''' Child async calls see the same snapshot object and mutate it in place, so their usage
    ''' reaches the caller even though AsyncLocal assignments made in a child do not flow back.
    ''' </summary>
    Private Shared ReadOnly _usageCapture As New AsyncLocal(Of SilaAiTokenUsageSnapshot)()

    Private Sub New()
    End Sub

    Public Shared Sub BeginUsageCapture()
        _usageCapture.Value = New SilaAiTokenUsageSnapshot()
    End Sub

    Public Shared Function ConsumeCapturedUsage() As SilaAiTokenUsageSnapshot
        Dim current = _usageCapture.Value
        _usageCapture.Value = Nothing
        ' Callers always receive a snapshot; with nothing captured it is empty and HasUsage is
        ' False.
        Return If(current, New SilaAiTokenUsageSnapshot())
    End Function

    Friend Shared Sub AddCapturedUsage(modelName As String, inputTokens As Long, outputTokens As Long, cachedTokens As Long, reasoningTokens As Long, actualTokens As Long, costUsd As Decimal, Optional isProviderActualCost As Boolean = False)
        Dim current = _usageCapture.Value
        If current Is Nothing Then Return
        current.Add(modelName, inputTokens, outputTokens, cachedTokens, reasoningTokens, actualTokens, costUsd, isProviderActualCost)
    End Sub
End Class
