' Holds a message template's code, name and body while it is edited; HasRequiredValues needs all
' three non-blank, and Copy returns a detached duplicate that can be edited independently.
Imports System

Friend NotInheritable Class VelratoWhatsAppTemplateEditModel
    Public Property Code As String
    Public Property Name As String
    Public Property Body As String

    Public Function HasRequiredValues() As Boolean
        Return Not String.IsNullOrWhiteSpace(Code) AndAlso
               Not String.IsNullOrWhiteSpace(Name) AndAlso
               Not String.IsNullOrWhiteSpace(Body)
    End Function

    Public Function Copy() As VelratoWhatsAppTemplateEditModel
        Return New VelratoWhatsAppTemplateEditModel() With {
            .Code = Code,
            .Name = Name,
            .Body = Body
        }
    End Function
End Class
