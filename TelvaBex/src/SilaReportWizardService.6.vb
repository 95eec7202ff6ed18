' Turns a draft's answered slots into lines for the confirmation text, maps slot keys to labels
' and creates new slot objects. It also declares the plain data classes the wizard works with:
' categories, report options, the draft that is serialised to JSON inside the pending session, its
' slots, and the result of resolving a typed entity name.
Imports DevExpress.XtraRichEdit.API.Layout
Imports Newtonsoft.Json


Partial Public NotInheritable Class SilaReportWizardService

    ''' <summary>
    ''' Only completed slots are listed, in slot order, and a skipped or blank slot reads "الكل".
    ''' For example, with item answered "X" and store skipped, the result is two lines, each a
    ''' label, then ": " and the value, joined by newlines with one trailing newline.
    ''' </summary>
    Private Shared Function BuildCleanSlotSummary(draft As SilaReportWizardDraft) As String
        If draft Is Nothing OrElse draft.Slots Is Nothing Then Return ""

        Dim filled As New List(Of String)

        For Each slot In draft.Slots
            If slot Is Nothing OrElse Not slot.Completed Then Continue For

            Dim value = If(slot.Skipped OrElse String.IsNullOrWhiteSpace(slot.ValueText), "الكل", slot.ValueText)

            filled.Add(GetCleanSlotLabel(slot.SlotKey) & ": " & value)
        Next

        ' With nothing completed the result is "", so the confirmation text gets no empty line.
        If filled.Count = 0 Then Return ""
        Return String.Join(Environment.NewLine, filled.ToArray()) & Environment.NewLine
    End Function


    Private Shared Function GetCleanSlotLabel(slotKey As String) As String
        ' If guards a Nothing key before Trim. Case Else returns the key exactly as passed,
        ' untrimmed.
        Select Case (If(slotKey, "")).Trim().ToLowerInvariant()
            Case "account" : Return ""
            Case "store" : Return ""
            Case "item" : Return "الصنف"
            Case "cost_center" : Return ""
            Case "mandob" : Return ""
            Case "shipping" : Return ""
            Case "work_order" : Return "أمر العمل"
            Case Else : Return slotKey
        End Select
    End Function


    ''' <summary>
    ''' Completed, Skipped, ValueText and ValueId keep their defaults, so a new slot is pending
    ''' until answered.
    ''' </summary>
    Private Shared Function CreateSlot(slotKey As String, promptText As String, manualPromptText As String, required As Boolean) As SilaReportWizardSlot
        Return New SilaReportWizardSlot() With {
            .SlotKey = slotKey,
            .PromptText = promptText,
            .ManualPromptText = manualPromptText,
            .Required = required
        }
    End Function

End Class

Public Class SilaReportWizardCategory
    Public Property CategoryKey As String
    Public Property Label As String
End Class

Public Class SilaReportWizardOption
    Public Property OptionKey As String
    Public Property Label As String
    Public Property Domain As String
    Public Property Action As String
    Public Property QueryShape As String
    Public Property Measure As String
    Public Property DetailLevel As String
    Public Property GroupBy As String
    Public Property RequiresSingleEntity As Boolean
End Class

''' <summary>
''' Every string starts as "" and the collections are created, so a new draft never holds Nothing
''' there. GetNextPendingSlot updates PendingSlotIndex.
''' </summary>
Public Class SilaReportWizardDraft
    Public Property CategoryKey As String = ""
    Public Property OptionKey As String = ""
    Public Property OptionLabel As String = ""
    Public Property Stage As String = ""
    Public Property PeriodKey As String = ""
    Public Property DateRange As New VelratoPlanDateRange()
    Public Property PendingSlotIndex As Integer = 0
    Public Property Slots As New List(Of SilaReportWizardSlot)()
    Public Property OriginalText As String = ""
End Class

''' <summary>
''' A slot that is both Completed and Skipped was answered with all or skip and gives no value.
''' ValueId is set only when a resolver found an id, and ValueText then holds that entity's display
''' text.
''' </summary>
Public Class SilaReportWizardSlot
    Public Property SlotKey As String = ""
    Public Property PromptText As String = ""
    Public Property ManualPromptText As String = ""
    Public Property Required As Boolean = False
    Public Property Completed As Boolean = False
    Public Property Skipped As Boolean = False
    Public Property ValueText As String = ""
    Public Property ValueId As Integer? = Nothing
End Class
Public Class SilaEntityResolutionResult
    Public Property EntityType As String = ""
    Public Property SourceText As String = ""
    Public Property ResolvedEntity As VelratoEntityRef = Nothing
    Public Property Suggestions As New List(Of VelratoSuggestionOption)()

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The entity type is trimmed and lowercased, and Nothing becomes "", so later comparisons need
    ''' no null checks.
    ''' </summary>
    Public Sub New(entityType As String, sourceText As String)
        Me.EntityType = If(entityType, "").Trim().ToLowerInvariant()
        Me.SourceText = If(sourceText, "").Trim()
    End Sub

    ''' <summary>
    ''' Resolved only with a positive id; a resolved entity with id 0 or no id counts as unresolved.
    ''' </summary>
    Public ReadOnly Property IsResolved As Boolean
        Get
            Return ResolvedEntity IsNot Nothing AndAlso ResolvedEntity.Id.HasValue AndAlso ResolvedEntity.Id.Value > 0
        End Get
    End Property

    Public ReadOnly Property IsAmbiguous As Boolean
        Get
            ' A single suggestion is not ambiguous; two or more are.
            Return Suggestions IsNot Nothing AndAlso Suggestions.Count > 1
        End Get
    End Property
End Class
