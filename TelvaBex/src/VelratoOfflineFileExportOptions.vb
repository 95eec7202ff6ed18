''' <summary>
'''   Settings for a file export of offline entries.
''' </summary>
Public NotInheritable Class VelratoOfflineFileExportOptions

    Public Sub New()
        ' Exports stop at 50000 entries unless the caller sets another limit.
        MaxEntries = 50000
    End Sub

    Public Property SinceSeq As Long

    Public Property MaxEntries As Integer

    Public Property Clock As Func(Of DateTime)

    Public Property Fault As Action(Of String)

End Class
