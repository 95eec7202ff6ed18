Imports System.Data.SqlClient
Imports System.Globalization

' The sync center screen's reads: the snapshot for its filter, and the batch order by work date.
Partial Public NotInheritable Class SilaWebSyncCenterService

    ''' <summary>
    ''' The snapshot for the screen's filter. The audit list covers the same period as the filter
    ''' (whole days, at least one); with no lower bound it covers the longest window, a year.
    ''' </summary>
    Public Function ReadSnapshot(filter As SilaWebSyncFilter) As SilaWebSyncSnapshot
        Dim days As Integer = 365
        If filter IsNot Nothing AndAlso filter.FromUtc.HasValue Then
            days = CInt(Math.Min(365.0, Math.Max(1.0, Math.Ceiling((DateTime.UtcNow - filter.FromUtc.Value).TotalDays))))
        End If
        Return LoadSnapshot(filter, days)
    End Function

    ''' <summary>
    ''' Orders awaiting requests by the work date they carry (LocalDate); requests without one go
    ''' last and equal dates keep the given order. Ids that are no longer requests are left out.
    ''' </summary>
    Public Shared Function OrderForApproval(service As SilaWebSyncCenterService, ids As IList(Of Guid)) As List(Of Guid)
        Dim dates As New Dictionary(Of Guid, DateTime)()
        If ids.Count > 0 Then
            Using c As New SqlConnection(service.ConnectionString)
                c.Open()
                Using cmd As New SqlCommand()
                    cmd.Connection = c
                    Dim names As New List(Of String)()
                    For i = 0 To ids.Count - 1
                        names.Add("@i" & i.ToString(CultureInfo.InvariantCulture))
                        cmd.Parameters.Add(names(i), SqlDbType.UniqueIdentifier).Value = ids(i)
                    Next
                    cmd.CommandText = "SELECT RequestID, LocalDate FROM sila_web.Request WHERE RequestID IN (" & String.Join(",", names) & ")"
                    Using r = cmd.ExecuteReader()
                        While r.Read()
                            dates(r.GetGuid(0)) = If(r.IsDBNull(1), DateTime.MaxValue, Convert.ToDateTime(r.GetValue(1), CultureInfo.InvariantCulture).Date)
                        End While
                    End Using
                End Using
            End Using
        End If
        Return ids.Where(Function(id) dates.ContainsKey(id)).OrderBy(Function(id) dates(id)).ToList()
    End Function

End Class
