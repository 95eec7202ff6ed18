Imports System.Globalization

''' <summary>
''' Reads the names of the records that a report's named parameters point at, as the studio
''' user may see them.
''' </summary>
Friend NotInheritable Class SilaReportDefinitionExecutor

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns one name per (key, id) request, keyed "key:id". An id the user cannot see gets a
    ''' note to choose again.
    ''' </summary>
    Friend Shared Function ReadACLNamesForSignature(requests As IEnumerable(Of Tuple(Of String, String)), context As VelratoReportStudioContext) As Dictionary(Of String, String)
        Dim names As New Dictionary(Of String, String)(StringComparer.Ordinal)
        For Each request In requests
            Dim id As Long
            Dim item As Newtonsoft.Json.Linq.JObject = Nothing
            If Long.TryParse(request.Item2, NumberStyles.None, CultureInfo.InvariantCulture, id) Then
                item = VelratoReportStudioEntityResolution.ResolveChoice(context, request.Item1, id, Nothing)
            End If
            names(request.Item1 & ":" & request.Item2) = If(item Is Nothing, "لم يُقرأ الاسم؛ اختر من جديد", CStr(item("label")))
        Next
        Return names
    End Function

End Class
