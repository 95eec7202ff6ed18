' Holds a rule's code and trigger code while it is edited; HasRequiredValues needs both non-blank,
' and Copy returns a detached duplicate.
Imports System

Friend NotInheritable Class VelratoWhatsAppRuleEditModel
    Public Property Code As String
    Public Property TriggerCode As String

    Public Function HasRequiredValues() As Boolean
        Return Not String.IsNullOrWhiteSpace(Code) AndAlso Not String.IsNullOrWhiteSpace(TriggerCode)
    End Function

    Public Function Copy() As VelratoWhatsAppRuleEditModel
        Return New VelratoWhatsAppRuleEditModel() With {
            .Code = Code,
            .TriggerCode = TriggerCode
        }
    End Function
End Class
