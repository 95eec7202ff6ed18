' Serializable record of one outage entry: a note, invoice, sheet and user numbers, three tick
' values and a lease flag, all marked as data members for data-contract serialization.
Imports System.Runtime.Serialization

''' <summary>
''' Serializable record of one outage entry.
''' </summary>
<DataContract()>
Friend NotInheritable Class SilaOutageDocument

    <DataMember()>
    Public Property Note As String

    <DataMember()>
    Public Property Invoice As Long

    <DataMember()>
    Public Property Sheet As Long

    <DataMember()>
    Public Property UserNumber As Long

    <DataMember()>
    Public Property CutUtcTicks As Long

    <DataMember()>
    Public Property LeaseTicks As Long

    <DataMember()>
    Public Property ProposedTicks As Long

    <DataMember()>
    Public Property TrackedLease As Boolean

End Class
