' Plain data classes that Json.NET maps to camelCase JSON keys: a package manifest listing its
' files with size and SHA-256 hash, city entries, per-day prayer time records and Hijri day
' entries. The manifest's date fields deserialize straight into Date and DateTimeOffset values.
' The prayer and Hijri records keep their dates and times as raw strings, so nothing here parses
' or checks them.
Imports Newtonsoft.Json

''' <summary>
''' ApprovedUtc is nullable, so a manifest with no approval key reads as Nothing rather than a
''' default date. ValidFrom and ValidTo are Date without an offset, unlike GeneratedUtc.
''' </summary>
Public NotInheritable Class SilaReligiousPackageManifest
    <JsonProperty("schemaVersion")> Public Property SchemaVersion As Integer
    <JsonProperty("packageId")> Public Property PackageId As String
    <JsonProperty("releaseSequence")> Public Property ReleaseSequence As Long
    <JsonProperty("keyId")> Public Property KeyId As String
    <JsonProperty("generatedUtc")> Public Property GeneratedUtc As DateTimeOffset
    <JsonProperty("validFrom")> Public Property ValidFrom As Date
    <JsonProperty("validTo")> Public Property ValidTo As Date
    <JsonProperty("minClientVersion")> Public Property MinClientVersion As String
    <JsonProperty("sourceName")> Public Property SourceName As String
    <JsonProperty("sourceUrl")> Public Property SourceUrl As String
    <JsonProperty("sourceVersion")> Public Property SourceVersion As String
    <JsonProperty("distributionStatus")> Public Property DistributionStatus As String
    <JsonProperty("licenseReference")> Public Property LicenseReference As String
    <JsonProperty("goldenCalendarReference")> Public Property GoldenCalendarReference As String
    <JsonProperty("awqafVerificationReference")> Public Property AwqafVerificationReference As String
    <JsonProperty("importedBy")> Public Property ImportedBy As String
    <JsonProperty("reviewedBy")> Public Property ReviewedBy As String
    <JsonProperty("approvedBy")> Public Property ApprovedBy As String
    <JsonProperty("approvedUtc")> Public Property ApprovedUtc As DateTimeOffset?
    ''' <summary>
    ''' With no initializer, Files stays Nothing when the JSON has no "files" key, so callers must
    ''' check it before iterating.
    ''' </summary>
    <JsonProperty("files")> Public Property Files As List(Of SilaReligiousPackageFileEntry)
End Class

Public NotInheritable Class SilaReligiousPackageFileEntry
    <JsonProperty("path")> Public Property Path As String
    ''' <summary>
    ''' Size is a Long, so entries larger than Integer.MaxValue bytes still fit.
    ''' </summary>
    <JsonProperty("size")> Public Property Size As Long
    <JsonProperty("sha256")> Public Property Sha256 As String
End Class

Public NotInheritable Class SilaReligiousCity
    <JsonProperty("code")> Public Property Code As String
    <JsonProperty("nameAr")> Public Property NameAr As String
    <JsonProperty("nameEn")> Public Property NameEn As String
    ''' <summary>
    ''' Both flags default to False when their keys are absent, because Boolean has no null state.
    ''' </summary>
    <JsonProperty("hasImsak")> Public Property HasImsak As Boolean
    <JsonProperty("hasKeroob")> Public Property HasKeroob As Boolean
End Class

Public NotInheritable Class SilaReligiousPrayerDayRecord
    ''' <summary>
    ''' The brackets are needed because Date is a Visual Basic keyword; the JSON key is still
    ''' "date".
    ''' </summary>
    <JsonProperty("date")> Public Property [Date] As String
    <JsonProperty("fajr")> Public Property Fajr As String
    <JsonProperty("sunrise")> Public Property Sunrise As String
    <JsonProperty("dhuhr")> Public Property Dhuhr As String
    <JsonProperty("asr")> Public Property Asr As String
    <JsonProperty("maghrib")> Public Property Maghrib As String
    <JsonProperty("isha")> Public Property Isha As String
    ''' <summary>
    ''' Optional times such as Imsak and Keroob stay Nothing when their keys are missing from a day
    ''' record.
    ''' </summary>
    <JsonProperty("imsak")> Public Property Imsak As String
    <JsonProperty("keroob")> Public Property Keroob As String
End Class

Public NotInheritable Class SilaReligiousHijriDay
    <JsonProperty("date")> Public Property [Date] As String
    <JsonProperty("day")> Public Property DayNumber As Integer
    <JsonProperty("month")> Public Property MonthNumber As Integer
    <JsonProperty("monthAr")> Public Property MonthAr As String
    <JsonProperty("year")> Public Property YearNumber As Integer
    ''' <summary>
    ''' Status is read through Json.NET's default enum conversion, with no converter attached here.
    ''' </summary>
    <JsonProperty("status")> Public Property Status As SilaReligiousHijriStatus
End Class
