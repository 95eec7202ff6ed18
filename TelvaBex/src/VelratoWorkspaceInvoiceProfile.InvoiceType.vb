Partial Public NotInheritable Class VelratoWorkspaceInvoiceProfile
    ''' <summary>The invoice type of the profile, matched against a command's InvoiceTypeValue.</summary>
    Public Property InvoiceType As Integer
End Class
