''' <summary>
''' Carries the outcome of a template save. Ok marks success with the template id and an optional
''' message, while Fail leaves success False, sets TemplateID to 0 and keeps only the message.
''' </summary>
Public Class MedicalTemplateSaveResult
    Public Property Success As Boolean = False
    Public Property TemplateID As Long = 0
    Public Property Message As String = ""

    Public Shared Function Ok(ByVal templateId As Long, Optional ByVal message As String = "") As MedicalTemplateSaveResult
        Return New MedicalTemplateSaveResult() With {.Success = True, .TemplateID = templateId, .Message = message}
    End Function

    Public Shared Function Fail(ByVal message As String) As MedicalTemplateSaveResult
        Return New MedicalTemplateSaveResult() With {.Success = False, .TemplateID = 0, .Message = message}
    End Function
End Class
