' Helpers of the marble editor that its pieces call.
Partial Public Class FrmMarbleEditor

    ''' <summary>The cut wage option of the given technician, or Nothing when none is offered.</summary>
    Private Function CutOptionFor(worker As Long) As VelratoMarbleCutWageOption
        If worker <= 0 Then Return Nothing
        Return _cutOptions.FirstOrDefault(Function(o) o.TechnicianTreeID = worker)
    End Function

    ''' <summary>The operation's own category, else the category of its service in the catalog.</summary>
    Private Function OperationCategory(operation As VelratoMarbleOperationDraft) As String
        If Not String.IsNullOrWhiteSpace(operation.Category) Then Return operation.Category
        Dim service = _catalog.Services.FirstOrDefault(Function(s) s.ServiceItemID = operation.ServiceItemID)
        Return If(service Is Nothing, "", service.EffectiveCategory)
    End Function

End Class
