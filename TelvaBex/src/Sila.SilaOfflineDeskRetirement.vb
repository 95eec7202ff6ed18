Imports System.IO

''' <summary>
''' Decides whether an offline desk may be replaced. Replacing the desk rebuilds
''' its store from scratch; a store whose sales have not all been delivered must
''' keep draining, because a replaced store leaves those sales unreachable.
''' </summary>
Friend NotInheritable Class SilaOfflineDeskRetirement

    Public Const MarkerFileName As String = "desk-retired.flag"

    Public Shared EntriesRetired As Boolean = True

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The sales that have not yet reached the server: pending, deposited or waiting.
    ''' </summary>
    Public Shared Function UndeliveredCount(store As VelratoOfflineStore) As Integer
        ' A missing or unprovisioned store counts as zero undelivered sales.
        If store Is Nothing OrElse Not store.IsProvisioned Then Return 0

        Dim count As Integer = 0
        For Each info As SilaOfflineStateInfo In store.ListStates()
            ' Matching is exact and case-sensitive; any other state is not counted as undelivered.
            If info.State = "pending" OrElse info.State = "deposited" OrElse info.State = "waiting" Then
                count += 1
            End If
        Next
        Return count
    End Function

    Public Shared Function IsRetired(storeFolder As String) As Boolean
        Try
            Return Not String.IsNullOrEmpty(storeFolder) AndAlso File.Exists(Path.Combine(storeFolder, MarkerFileName))
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return False
        End Try
    End Function

    Public Shared Function CurrentFolder() As String
        Dim companyKey As String = SilaOfflineDesk.CurrentCompanyKey()
        ' An empty folder makes IsRetired return False and MarkRetired fail.
        If String.IsNullOrEmpty(companyKey) Then Return String.Empty
        Return Path.Combine(VelratoOfflineStore.DefaultRoot(), companyKey)
    End Function

    Public Shared Function MarkRetired(storeFolder As String) As Boolean
        Try
            If String.IsNullOrEmpty(storeFolder) OrElse Not Directory.Exists(storeFolder) Then Return False

            Dim markerPath As String = Path.Combine(storeFolder, MarkerFileName)
            Dim utcNow As Date = Date.UtcNow
            ' Invariant culture keeps the UTC timestamp format independent of the machine's
            ' locale.
            File.WriteAllText(markerPath, utcNow.ToString("yyyy-MM-ddTHH:mm:ssZ", Globalization.CultureInfo.InvariantCulture))
            Return True
        Catch ex As IOException
            Return False
        Catch ex As UnauthorizedAccessException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True while the desk must be kept: either it still holds unsent sales, or
    ''' the attempt to mark it retired failed and the drain has to go on.
    ''' </summary>
    Public Shared Function KeepDraining(store As VelratoOfflineStore) As Boolean
        ' With no store, nothing can be counted, so the desk is kept.
        If store Is Nothing Then Return True
        If UndeliveredCount(store) > 0 Then Return True

        ' This call writes the marker as a side effect, so asking whether to keep draining retires
        ' the desk once no undelivered sales remain.
        Return Not MarkRetired(store.Folder)
    End Function

End Class
''' <summary>
''' Outcome of a desk action.
''' </summary>
Public NotInheritable Class SilaDeskActionResult
    Public Property Ok As Boolean
    Public Property Line As String = String.Empty
    Public Property FilePath As String = String.Empty
    Public Property Count As Integer
    Public Property Import As SilaOfflineFileImportResult
End Class
