''' <summary>
''' Who asks to enter a company's read-only reference copy, and the rules for the company key that
''' names the copy's folder and database.
''' </summary>
Public NotInheritable Class SilaReferenceTicket
    Private Shared ReadOnly CompanyKeyRule As New Text.RegularExpressions.Regex("^[0-9A-Za-z]{32,64}$", Text.RegularExpressions.RegexOptions.CultureInvariant)

    Public Property CompanyKey As String
    Public Property UserNo As Long

    ''' <summary>
    ''' Letters and digits only, as the offline store requires for its folder names, and at least
    ''' 32 of them, since the reference database name takes the first 32.
    ''' </summary>
    Public Shared Function IsCompanyKey(companyKey As String) As Boolean
        Return companyKey IsNot Nothing AndAlso CompanyKeyRule.IsMatch(companyKey)
    End Function

    ''' <summary>The company's folder under the offline root; the reference shares it with the offline store.</summary>
    Public Shared Function FolderOf(rootFolder As String, companyKey As String) As String
        If String.IsNullOrWhiteSpace(rootFolder) OrElse Not IsCompanyKey(companyKey) Then Throw New ArgumentException("company")
        Return IO.Path.Combine(IO.Path.GetFullPath(rootFolder), companyKey)
    End Function
End Class
