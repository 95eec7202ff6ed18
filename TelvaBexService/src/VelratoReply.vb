''' <summary>
''' Base of every reply the service sends back over the pipe (see VelratoServiceMessages.vb).
''' </summary>
Public MustInherit Class VelratoReply
End Class
