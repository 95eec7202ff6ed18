''' <summary>
''' The company side a local branch copy is judged against: the connection of the company this
''' program has open.
''' </summary>
Public NotInheritable Class OnlineSource

    ''' <summary>The open company's connection, or empty when no company is open.</summary>
    Public Function CompanyConnection() As String
        Try
            Return TelvaBexModule.OBJ.SQLconn.ConnectionString
        Catch ex As NullReferenceException
            Return String.Empty
        End Try
    End Function

End Class
