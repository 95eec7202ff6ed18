' Builds an Arabic caption from the assembly's file version and a release date held in assembly
' metadata, using a "not specified" phrase for either value when it is missing.
Imports System.Globalization
Imports System.Reflection

Public NotInheritable Class SilaReleaseInformation

    Private Sub New()
        ' Utility type: no instance initialization is intended.
    End Sub

    Public Shared Function Caption() As String

        Dim assembly = GetType(SilaReleaseInformation).Assembly
        Dim version = assembly.GetCustomAttribute(Of AssemblyFileVersionAttribute)()
        Dim releaseDate = String.Empty

        For Each metadata In assembly.GetCustomAttributes(Of AssemblyMetadataAttribute)()
            ' Only the first entry keyed SilaReleaseDate is read; the loop exits after it even if
            ' its value fails to parse.
            If metadata.Key <> "SilaReleaseDate" Then Continue For

            Dim parsedReleaseDate As Date
            ' Only exact yyyy-MM-dd values are accepted and shown with slashes; anything else
            ' leaves the date empty.
            If Date.TryParseExact(metadata.Value, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, parsedReleaseDate) Then
                releaseDate = parsedReleaseDate.ToString("yyyy/MM/dd", CultureInfo.InvariantCulture)
            End If

            Exit For
        Next

        Return $"الإصدار: {If(version Is Nothing, "غير محدد", version.Version)}    |    تاريخ الإصدار: {If(releaseDate.Length = 0, "غير محدد", releaseDate)}"

    End Function

End Class
