''' <summary>
''' The first load run from Shown, and the "more" menu's items, each doing what its toolbar button
''' does.
''' </summary>
Partial Public Class FrmCrmCustomerFile

    ''' <summary>Reads the file and fills the card, then starts the counters and balance tile.</summary>
    Private Sub RunFirstLoad()
        SafeRun(AddressOf ReloadCore)
        LoadCountersAsync()
    End Sub

    Private Sub CrmOpenQuotation()
        BtnQuotation_Click(BtnQuotation, EventArgs.Empty)
    End Sub

    Private Sub CrmOpenPartyCard()
        BtnPartyCard_Click(BtnPartyCard, EventArgs.Empty)
    End Sub

    Private Sub CrmArchivePerson()
        BtnArchive_Click(BtnArchive, EventArgs.Empty)
    End Sub

    Private Sub CrmShowLocation()
        BtnLocation_Click(BtnLocation, EventArgs.Empty)
    End Sub

    Private Sub CrmReloadDetails()
        BtnRefresh_Click(BtnRefresh, EventArgs.Empty)
    End Sub

    ''' <summary>Per-currency balances (CurrName, Balance) of the card party's account, read through its CRM party.</summary>
    Private Function GetPartyBalance(partyId As Long) As DataTable
        Dim crmId = SilaCrmCustomerFileData.EnsureCrmParty(service, partyId)
        Return If(crmId > 0, SilaCrmDesktop.FinancialSummary(service, "Party", crmId), New DataTable())
    End Function

End Class
