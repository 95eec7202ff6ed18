' Parses a versioned, line-based INI text into validated package records without touching the
' network. Parse strips a byte order mark, requires an exact marker line before anything else, and
' groups key=value lines under bracketed section headers in file order. Each section then goes to
' Build, which checks fields in a fixed order and stops at the first failure by calling Reject.
' Reject writes to the shared RejectCode so that a specific reason replaces the generic defaults,
' but a specific reason already recorded is never replaced.
Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Surumlu, kati bir INI metnini ayristirir ve her bolumu bir paket olarak<br/>
''' dogrular. Ag kullanmaz.
''' </summary>
Friend NotInheritable Class VelratoLocalDbDescriptor
    ''' <summary>
    ''' Holds only sections that passed every check in Build, kept in the order they appeared in the
    ''' text.
    ''' </summary>
    Public ReadOnly Property Packages As New List(Of VelratoLocalDbPackage)

    ''' <summary>
    ''' Gecerli paket cikmazsa nedeni bildiren red kodu; ilk belirli red nedeni tasinir.
    ''' </summary>
    Public Property RejectCode As SilaLocalEngineInstallCode = SilaLocalEngineInstallCode.NotPublished

    ''' <summary>
    ''' Becomes True once any text is left after trimming, which separates empty input (False,
    ''' NotPublished) from text that was rejected.
    ''' </summary>
    Public Property HadText As Boolean

    Public Shared Function Parse(text As String) As VelratoLocalDbDescriptor
        Dim descriptor As New VelratoLocalDbDescriptor
        ' A Nothing argument is treated as empty, and the byte order mark is removed before the
        ' trim so that a leading mark cannot hide the content.
        Dim source = If(text, "").TrimStart(ChrW(&HFEFF)).Trim()
        If source = "" Then Return descriptor
        descriptor.HadText = True
        ' From this point, a missing marker or a text with no valid section reports
        ' DescriptorInvalid unless Build records a more specific code.
        descriptor.RejectCode = SilaLocalEngineInstallCode.DescriptorInvalid

        ' Bolum sirasiyla toplanir; yinelenen bolum adi ikinci bolumu olusturur.
        Dim sections As New List(Of KeyValuePair(Of String, Dictionary(Of String, String)))
        Dim current As Dictionary(Of String, String) = Nothing
        Dim sawMarker = False
        ' Splitting on both CR and LF and dropping empty entries handles CRLF, LF and lone CR line
        ' endings in the same way.
        For Each line As String In source.Split({ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            Dim trimmed = line.Trim()
            If trimmed = "" OrElse trimmed.StartsWith("#", StringComparison.Ordinal) _
               OrElse trimmed.StartsWith(";", StringComparison.Ordinal) Then Continue For
            ' The marker must be the first line that is not blank or a comment, and it must match
            ' exactly and case-sensitively; for example, "VelratoLocalDbDescriptor = 1" fails and
            ' ends parsing with no packages.
            If Not sawMarker Then
                If Not String.Equals(trimmed, "VelratoLocalDbDescriptor=1", StringComparison.Ordinal) Then
                    Return descriptor
                End If
                sawMarker = True
                Continue For
            End If
            Dim section = Regex.Match(trimmed, "^\[([A-Za-z0-9_-]{1,24})\]$")
            If section.Success Then
                current = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                sections.Add(New KeyValuePair(Of String, Dictionary(Of String, String))(section.Groups(1).Value, current))
            Else
                Dim pair = Regex.Match(trimmed, "^([A-Za-z0-9]{1,24})\s*=\s*(.*)$")
                ' Pairs that appear before the first section header have no dictionary and are
                ' dropped, and lines matching neither pattern are ignored without error.
                If pair.Success AndAlso current IsNot Nothing Then
                    ' Keys compare case-insensitively, and a repeated key overwrites the earlier
                    ' value.
                    current(pair.Groups(1).Value) = pair.Groups(2).Value.Trim()
                End If
            End If
        Next

        For Each section In sections
            Dim package = Build(descriptor, section.Key, section.Value)
            If package IsNot Nothing Then descriptor.Packages.Add(package)
        Next
        Return descriptor
    End Function

    Private Shared Function Build(descriptor As VelratoLocalDbDescriptor, id As String, values As Dictionary(Of String, String)) As VelratoLocalDbPackage
        Dim package As New VelratoLocalDbPackage With {.Id = id}
        Dim value As String = Nothing
        ' Sha256 is lowercased here so that uppercase hex passes the check below; a missing value
        ' becomes "", which fails it.
        Dim sha = If(values.TryGetValue("Sha256", value), value.ToLowerInvariant(), "")
        Dim url = If(values.TryGetValue("Url", value), value, "")

        If Not values.TryGetValue("LocalDbVersion", value) OrElse
           Not Regex.IsMatch(value, "^\d{1,3}\.\d{1,3}$") Then
            Return Reject(descriptor, SilaLocalEngineInstallCode.DescriptorInvalid)
        End If
        package.LocalDbVersion = value
        ' Only the major part is tested: "15.0" gives 15 and is accepted, while "12.9" gives 12
        ' and is rejected.
        Dim major = Integer.Parse(value.Split("."c)(0), CultureInfo.InvariantCulture)
        If major < 13 Then Return Reject(descriptor, SilaLocalEngineInstallCode.DescriptorInvalid)

        ' Arch is compared case-sensitively, so "X64" is rejected.
        If Not values.TryGetValue("Arch", value) OrElse (value <> "x64" AndAlso value <> "x86") Then
            Return Reject(descriptor, SilaLocalEngineInstallCode.DescriptorInvalid)
        End If
        package.Arch = value

        Dim minVersion As Version = Nothing
        ' Version.TryParse needs at least major and minor parts, so "10" fails and "10.0.17763"
        ' passes.
        If Not values.TryGetValue("MinWindows", value) OrElse
           Not Version.TryParse(value, minVersion) Then
            Return Reject(descriptor, SilaLocalEngineInstallCode.DescriptorInvalid)
        End If
        package.MinWindows = minVersion
        ' An empty MaxWindows is treated as absent and leaves the property Nothing.
        If values.TryGetValue("MaxWindows", value) AndAlso value <> "" Then
            Dim maxVersion As Version = Nothing
            If Not Version.TryParse(value, maxVersion) Then
                Return Reject(descriptor, SilaLocalEngineInstallCode.DescriptorInvalid)
            End If
            package.MaxWindows = maxVersion
        End If

        If Not Regex.IsMatch(sha, "^[0-9a-f]{64}$") Then
            Return Reject(descriptor, SilaLocalEngineInstallCode.DescriptorInvalid)
        End If
        package.Sha256 = sha

        Dim size As Long
        ' NumberStyles.None rejects signs, spaces and separators, and the upper bound 209715200
        ' equals 200 × 1024 × 1024.
        If Not values.TryGetValue("SizeBytes", value) OrElse
           Not Long.TryParse(value, NumberStyles.None, CultureInfo.InvariantCulture, size) OrElse
           size <= 0 OrElse size > 209715200L Then
            ' TryParse leaves size at 0 on failure or overflow, so missing, unparseable, zero and
            ' overflowing values all report SizeMissing; only a parsed value above the limit
            ' reports SizeExceeded.
            Return Reject(descriptor, If(size > 209715200L,
                                         SilaLocalEngineInstallCode.SizeExceeded,
                                         SilaLocalEngineInstallCode.SizeMissing))
        End If
        package.SizeBytes = size

        ' A missing Url defaults to "" and is therefore reported as InsecureUrl rather than as an
        ' invalid descriptor.
        If Not url.StartsWith("https://", StringComparison.OrdinalIgnoreCase) Then
            Return Reject(descriptor, SilaLocalEngineInstallCode.InsecureUrl)
        End If
        If Not LocalEngineRealDownloader.IsTrustedStartUrl(url) Then Return Reject(descriptor, SilaLocalEngineInstallCode.HostNotTrusted)
        package.Url = url
        Return package
    End Function

    Private Shared Function Reject(descriptor As VelratoLocalDbDescriptor, code As SilaLocalEngineInstallCode) As VelratoLocalDbPackage
        ' Because only the generic codes are replaced, the first specific reason across all
        ' sections wins; for example, section A with SizeExceeded followed by section B with
        ' InsecureUrl leaves SizeExceeded.
        If descriptor.RejectCode = SilaLocalEngineInstallCode.NotPublished OrElse
           descriptor.RejectCode = SilaLocalEngineInstallCode.DescriptorInvalid Then
            descriptor.RejectCode = code
        End If
        Return Nothing
    End Function
End Class

''' <summary>
''' Holds the values of one section after Build has checked them.
''' </summary>
Friend NotInheritable Class VelratoLocalDbPackage
    Public Property Id As String = ""
    Public Property LocalDbVersion As String = ""
    Public Property Arch As String = ""
    Public Property MinWindows As Version
    Public Property MaxWindows As Version
    Public Property Sha256 As String = ""
    Public Property SizeBytes As Long
    Public Property Url As String = ""
End Class
