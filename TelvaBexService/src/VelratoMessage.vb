''' <summary>
''' Base of every request and event that crosses the pipe between the program and the service
''' (see VelratoServiceMessages.vb).
''' </summary>
Public MustInherit Class VelratoMessage
End Class
