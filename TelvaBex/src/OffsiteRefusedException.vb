''' <summary>بيترمى لما السيرفر يرفض العملية.</summary>
Public NotInheritable Class OffsiteRefusedException
    Inherits Exception

    ''' <summary>
    ''' Passes the message unchanged to Exception; this is the only constructor.
    ''' </summary>
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class
