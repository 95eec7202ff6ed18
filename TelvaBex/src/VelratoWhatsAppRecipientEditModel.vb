' Holds a recipient's name and phone while it is edited, and wraps the dialog's outcome in an
' immutable result. The result checks the action and, unless it is Cancel, requires a phone. Both
' its constructor and its Model getter copy the model, so no caller can change the stored
' instance.
Imports System

Friend NotInheritable Class VelratoWhatsAppRecipientEditModel
    Public Property Name As String
    Public Property Phone As String

    Public Function HasRequiredValues() As Boolean
        ' Only the phone is required, and its format is not checked here; the name may be blank.
        Return Not String.IsNullOrWhiteSpace(Phone)
    End Function

    Public Function Copy() As VelratoWhatsAppRecipientEditModel
        Return New VelratoWhatsAppRecipientEditModel() With {
            .Name = Name,
            .Phone = Phone
        }
    End Function
End Class

Friend NotInheritable Class VelratoWhatsAppRecipientEditResult
    Private ReadOnly _action As VelratoWhatsAppDialogCommitAction
    Private ReadOnly _model As VelratoWhatsAppRecipientEditModel

    Public Sub New(ByVal action As VelratoWhatsAppDialogCommitAction, ByVal model As VelratoWhatsAppRecipientEditModel)
        If model Is Nothing Then Throw New ArgumentNullException(NameOf(model))
        ' Only Cancel, Save and SaveAndAddAnother are accepted; Cancel skips validation, so a
        ' blank model may come back with it.
        If action <> VelratoWhatsAppDialogCommitAction.Cancel AndAlso action <> VelratoWhatsAppDialogCommitAction.Save AndAlso action <> VelratoWhatsAppDialogCommitAction.SaveAndAddAnother Then
            Throw New ArgumentOutOfRangeException(NameOf(action))
        End If
        If action <> VelratoWhatsAppDialogCommitAction.Cancel AndAlso Not model.HasRequiredValues() Then
            Throw New ArgumentException("WA_RECIPIENT_REQUIRED", NameOf(model))
        End If

        _action = action
        _model = model.Copy()
    End Sub

    Public ReadOnly Property Action As VelratoWhatsAppDialogCommitAction
        Get
            Return _action
        End Get
    End Property

    Public ReadOnly Property Model As VelratoWhatsAppRecipientEditModel
        Get
            Return _model.Copy()
        End Get
    End Property
End Class
