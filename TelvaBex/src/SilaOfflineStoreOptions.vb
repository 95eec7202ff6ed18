' Store settings and named fault-point sequences. Options default to a 3000 ms mutex wait, empty
' mirror folders and false flags. Each fault-point array lists point names in the order the steps
' of one operation pass them.
Option Strict On
Option Explicit On

Public NotInheritable Class SilaOfflineStoreOptions
    Public Property MutexWaitMs As Integer = 3000
    Public Property Fault As Action(Of String)
    Public Property MirrorFolder As String = String.Empty
    Public Property MachineScope As Boolean
    Public Property FileMirrorFolder As String = String.Empty
    Public Property FileMirrorFolder2 As String = String.Empty
    Public Property HealAllVoids As Boolean
End Class

Public NotInheritable Class SilaOfflineFaultPoints
    Public Shared ReadOnly Capture As String() = New String() {
        "capture.begin", "reserve.temp", "reserve.main", "reserve.alt",
        "doc.temp", "doc.renamed", "capture.mirrored", "state.temp", "state.renamed", "capture.end"}
    Public Shared ReadOnly SetState As String() = New String() {"setstate.temp", "setstate.replaced"}
    ''' <summary>
    ''' Matches Capture, with the two void.mark points inserted before capture.end.
    ''' </summary>
    Public Shared ReadOnly Voided As String() = New String() {
        "capture.begin", "reserve.temp", "reserve.main", "reserve.alt",
        "doc.temp", "doc.renamed", "capture.mirrored", "state.temp", "state.renamed",
        "void.mark.temp", "void.mark.renamed", "capture.end"}
    Public Shared ReadOnly GapFill As String() = New String() {
        "gap.doc.temp", "gap.doc.renamed", "gap.state.temp", "gap.state.renamed"}
    ''' <summary>
    ''' Exactly Capture followed by Voided, so the two capture runs show up as repeated names. Any
    ''' code that counts hits must expect each repeated name twice.
    ''' </summary>
    Public Shared ReadOnly Replaced As String() = New String() {
        "capture.begin", "reserve.temp", "reserve.main", "reserve.alt",
        "doc.temp", "doc.renamed", "capture.mirrored", "state.temp", "state.renamed", "capture.end",
        "capture.begin", "reserve.temp", "reserve.main", "reserve.alt",
        "doc.temp", "doc.renamed", "capture.mirrored", "state.temp", "state.renamed",
        "void.mark.temp", "void.mark.renamed", "capture.end"}

    ''' <summary>
    ''' A private constructor prevents instances; the class only exposes shared arrays.
    ''' </summary>
    Private Sub New()
    End Sub
End Class
