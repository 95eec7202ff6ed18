Partial Public Class FrmLabDeviceCenter
    ''' <summary>
    ''' Probes the device at address:port without writing to it; Item1 tells whether it answered
    ''' and Item2 carries the listener's message for the status line.
    ''' </summary>
    Private Shared Function TestDeviceConnection(address As String, port As Integer) As Tuple(Of Boolean, String)
        Dim message As String = ""
        Dim connected = LabDeviceListener.TryConnect(address, port, message)
        Return Tuple.Create(connected, message)
    End Function
    ''' <summary>The result templates linked to the lab item the form was opened for, read in the given clinic.</summary>
    Private Function FetchTemplateIds(connectionString As String, instrumentId As Long, clinicId As Long) As List(Of Long)
        Return LabDeviceConfigurationService.ReadItemTemplateIds(connectionString, CurrentUser, clinicId, InitialItemID)
    End Function
End Class
