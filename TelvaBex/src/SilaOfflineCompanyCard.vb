''' <summary>The company card an offline store keeps for a company.</summary>
''' <remarks>It names the company and where it lives, and carries the licence
''' facts and grant captured while the live database was reachable.</remarks>
Public NotInheritable Class SilaOfflineCompanyCard
    ''' <summary>The company's offline key.</summary>
    Public Property CompanyKey As String = String.Empty

    ''' <summary>The company's name to show.</summary>
    Public Property DisplayName As String = String.Empty

    ''' <summary>The server the desktop routes this company to.</summary>
    Public Property Server As String = String.Empty

    ''' <summary>The database the desktop routes this company to.</summary>
    Public Property Database As String = String.Empty

    ''' <summary>The company's id on that database.</summary>
    Public Property CompanyId As String = String.Empty

    ''' <summary>When this card was last refreshed, UTC.</summary>
    Public Property UpdatedUtc As DateTime

    ''' <summary>The licence facts of the company, carried down to the offline desk
    ''' without the database.</summary>
    Public Property Licence As SilaOfflineLicenceFacts

    ''' <summary>The licence grant, carried down while the live database was still
    ''' reachable.</summary>
    Public Property LicenceGrant As SilaOfflineLicenceGrant
End Class
