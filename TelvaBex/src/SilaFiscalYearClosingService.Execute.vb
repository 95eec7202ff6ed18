' Sends a closing request to the handler for its mode: separate-database rollover, same-database
' close or zero-only, and returns that handler's result.
Partial Public NotInheritable Class SilaFiscalYearClosingService
    ''' <summary>Runs the closing the request's mode names.</summary>
    Public Shared Function Execute(ByVal request As SilaFiscalYearClosingRequest) As VelratoFiscalYearClosingResult
        ' A null request throws before any mode is read.
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        Select Case request.Mode
            Case SilaFiscalYearClosingMode.SeparateDatabase : Return ExecuteSeparateDatabaseRollover(request)
            Case SilaFiscalYearClosingMode.SameDatabase : Return ExecuteSameDatabaseClose(request)
            Case SilaFiscalYearClosingMode.ZeroOnly : Return ExecuteZeroOnly(request)
            ' A mode outside the three handled values throws instead of returning a failed result.
            Case Else : Throw New ArgumentOutOfRangeException(NameOf(request), "Unknown closing mode.")
        End Select
    End Function
End Class
