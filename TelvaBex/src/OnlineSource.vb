''' <summary>
''' The company side a local branch copy is judged against: the connection of the company this
''' program has open.
''' </summary>
Public NotInheritable Class OnlineSource

    ''' <summary>The open company's connection, or empty when no company is open.</summary>
    Public Function CompanyConnection() As String
        Dim company = TelvaBexModule.OBJ
        Return If(company Is Nothing OrElse company.SQLconn Is Nothing, String.Empty, company.SQLconn.ConnectionString)
    End Function

End Class
