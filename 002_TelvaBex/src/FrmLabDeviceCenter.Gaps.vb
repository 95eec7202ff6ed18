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
End Class
