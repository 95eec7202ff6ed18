''' <summary>
''' Broadcasts received lab device results to shared subscribers and defines two plain holders: a
''' receipt for a processed device message and its reply, and a result draft awaiting review. Notify
''' calls each subscriber separately, logging any exception so later subscribers still run.
''' </summary>
Public NotInheritable Class LabDeviceNotifications
    Private Sub New()
    End Sub

    Public Shared Event ResultReceived As EventHandler(Of LabDeviceReceivedEventArgs)

    Public Shared Sub Notify(args As LabDeviceReceivedEventArgs)
        If args Is Nothing Then Exit Sub

        ' Takes one snapshot of the subscriber list, so handlers added or removed during this pass
        ' don't change it.
        Dim handlers As EventHandler(Of LabDeviceReceivedEventArgs) = ResultReceivedEvent
        If handlers Is Nothing Then Exit Sub
        For Each handler As EventHandler(Of LabDeviceReceivedEventArgs) In handlers.GetInvocationList
            Try
                ' The sender is Nothing because the event is shared, not tied to an instance.
                handler.Invoke(Nothing, args)
            Catch ex As Exception
                Trace.TraceError("Lab device refresh: " & ex.Message)
            End Try
        Next
    End Sub
End Class

Public NotInheritable Class LabDeviceReceipt
    Public Property MessageID As Long
    Public Property Duplicate As Boolean
    ''' <summary>
    ''' The default "AA" is the HL7 application-accept code.
    ''' </summary>
    Public Property AckCode As String = "AA"
    Public Property AckText As String = ""
    Public Property ReplyText As String = ""
    Public Property Status As String = ""
    Public Property Message As LabHl7Message
End Class

Public NotInheritable Class LabDevicePendingDraft
    Public Property Draft As LabResultDraft
    Public Property InstrumentName As String = ""
    Public Property DeviceSampleId As String = ""
    Public Property SpecimenCode As String = ""
    Public Property NeedsLink As Boolean
    Public Property ReceivedAt As Date?
    Public Property ValueCount As Integer
    Public ReadOnly Property Notes As New List(Of String)
    Public Property ForSavedResult As Boolean
    ''' <summary>
    ''' The ordinal comparer makes keys case-sensitive.
    ''' </summary>
    Public ReadOnly Property DeviceReferences As New Dictionary(Of String, LabReferenceOverride)(StringComparer.Ordinal)
End Class
