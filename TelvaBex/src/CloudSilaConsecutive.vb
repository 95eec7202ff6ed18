''' <summary>Matching of a cloud company's database against the database being opened.</summary>
Friend Module CloudSilaConsecutive

    ''' <summary>Database names match without regard to case, as in the cloud company list.</summary>
    Friend Function SameConnectionTarget(companyDatabase As String, database As String) As Boolean
        Return String.Equals(companyDatabase, database, StringComparison.OrdinalIgnoreCase)
    End Function

End Module
