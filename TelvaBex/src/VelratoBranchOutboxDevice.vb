''' <summary>
''' Makes sure the branch outbox store is provisioned. It opens the store for the branch connection
''' and stops if the store cannot be opened or is already provisioned. It also stops if no company
''' link can be read from the store folder. Otherwise it provisions the store against the company
''' connection built from that link. Every exception except out-of-memory is swallowed, and only its
''' type name is traced.
''' </summary>
Public NotInheritable Class VelratoBranchOutboxDevice
    Implements ISilaBranchOutboxDevice

    Public Sub EnsureOutboxDevice(branchConnectionString As String) _
        Implements ISilaBranchOutboxDevice.EnsureOutboxDevice
        Try
            Dim reason As String = String.Empty
            Using store = VelratoBranchOutboxUpload.TryOpenOutboxStore(branchConnectionString, reason)
                If store Is Nothing OrElse store.IsProvisioned Then Exit Sub
                Dim link As SilaBranchCompanyLinkData = Nothing
                If Not VelratoBranchOutboxUpload.TryReadLink(store.Folder, link) Then Exit Sub
                Dim provisionMessage As String = String.Empty
                VelratoBranchOutboxUpload.TryProvision(
                    VelratoBranchOutboxUpload.CompanyConnectionString(link), store, provisionMessage)
            End Using
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Trace.WriteLine("Branch outbox provision: " & ex.GetType().Name)
        End Try
    End Sub

End Class

''' <summary>
''' Row data for branch reconciliation. String properties start empty rather than null, and only
''' DocDate may be absent.
''' </summary>
Public NotInheritable Class VelratoBranchReconcileRow
    Public Property Family As String = String.Empty

    Public Property KeyId As Long

    Public Property RequestId As Guid

    Public Property SendState As String = String.Empty

    Public Property Seq As Long

    Public Property HeldNotAtCompany As Boolean

    Public Property KindName As String = String.Empty

    Public Property Number As String = String.Empty

    Public Property DocDate As DateTime?

    Public Property Total As Decimal
End Class
