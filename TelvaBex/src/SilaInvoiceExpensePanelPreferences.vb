' Stores one height per connection target, user and sheet as a JSON object in the user setting
' InvoiceExpensePanelHeights. CreateKey builds the key, Read looks it up in the settings as
' currently loaded, and Write goes through SilaSettingsStore.UpdateSettings, which reloads,
' changes and saves under a cross-process lock. Deserialize and Serialize both keep only named
' entries with values from 0 to MaximumHeight96.
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Globalization
Imports System.Security.Cryptography
Imports System.Text

Public NotInheritable Class SilaInvoiceExpensePanelPreferences

    Private Const MaximumHeight96 As Integer = 4096

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Trims and upper-cases server and database, then prefixes each with its length before
    ''' hashing, so "AB"+"C" ("2:AB1:C") and "A"+"BC" ("1:A2:BC") hash differently. The key is 64
    ''' uppercase hex characters, then "|userID|sheet".
    ''' </summary>
    Public Shared Function CreateKey(connectionString As String, userID As Long, sheet As Long) As String
        Dim builder As New SqlConnectionStringBuilder(If(connectionString, String.Empty))
        Dim server As String = builder.DataSource.Trim().ToUpperInvariant()
        Dim database As String = builder.InitialCatalog.Trim().ToUpperInvariant()
        Dim identity As String = server.Length.ToString(CultureInfo.InvariantCulture) & ":" & server & database.Length.ToString(CultureInfo.InvariantCulture) & ":" & database
        Dim digest As String
        Using sha256 As SHA256 = SHA256.Create()
            digest = BitConverter.ToString(sha256.ComputeHash(Encoding.UTF8.GetBytes(identity))).Replace("-", String.Empty)
        End Using
        Return digest & "|" & userID.ToString(CultureInfo.InvariantCulture) & "|" & sheet.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns 0 for a blank key, a missing entry or unreadable JSON, so 0 also means "nothing
    ''' stored"; it does not reload settings from disk.
    ''' </summary>
    Public Shared Function Read(key As String) As Integer
        If String.IsNullOrWhiteSpace(key) Then
            Return 0
        End If
        Dim values As Dictionary(Of String, Integer) = Deserialize(My.Settings.InvoiceExpensePanelHeights)
        Dim value As Integer
        If values.TryGetValue(key, value) Then
            Return value
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Arguments are checked before the lock is taken. Inside it the JSON is read again after
    ''' UpdateSettings reloads, so entries saved by other processes meanwhile are kept.
    ''' </summary>
    Public Shared Sub Write(key As String, height96 As Integer)
        If String.IsNullOrWhiteSpace(key) Then
            Throw New ArgumentException("A panel preference key is required.", NameOf(key))
        End If
        If height96 < 0 OrElse height96 > MaximumHeight96 Then
            Throw New ArgumentOutOfRangeException(NameOf(height96))
        End If
        SilaSettingsStore.UpdateSettings(
            Sub()
                Dim values As Dictionary(Of String, Integer) = Deserialize(My.Settings.InvoiceExpensePanelHeights)
                values(key) = height96
                My.Settings.InvoiceExpensePanelHeights = Serialize(values)
            End Sub)
    End Sub

    ''' <summary>
    ''' Keys compare ordinally, so they are case-sensitive. Malformed JSON is swallowed and yields
    ''' an empty dictionary, so the next Write replaces it.
    ''' </summary>
    Public Shared Function Deserialize(json As String) As Dictionary(Of String, Integer)
        Dim result As New Dictionary(Of String, Integer)(StringComparer.Ordinal)
        If String.IsNullOrWhiteSpace(json) Then
            Return result
        End If
        Try
            Dim obj As JObject = JsonConvert.DeserializeObject(Of JObject)(json)
            If obj Is Nothing Then Return result
            For Each prop In obj.Properties()
                Dim panelValue As Integer
                If Not String.IsNullOrWhiteSpace(prop.Name) Then
                    ' Only JSON integer tokens count: 120.0 and "120" are skipped, and TryParse
                    ' also skips integers beyond Int32, such as 5000000000.
                    If prop.Value.Type = JTokenType.Integer AndAlso Integer.TryParse(prop.Value.ToString(Formatting.None), NumberStyles.Integer, CultureInfo.InvariantCulture, panelValue) AndAlso panelValue >= 0 AndAlso panelValue <= MaximumHeight96 Then
                        result(prop.Name) = panelValue
                    End If
                End If
            Next
        Catch jsonEx As JsonException
        End Try
        Return result
    End Function

    Public Shared Function Serialize(values As IDictionary(Of String, Integer)) As String
        ' A sorted ordinal dictionary makes the output independent of input order: {"b":10,"a":5}
        ' is written as {"a":5,"b":10}. Out-of-range or blank-key entries are dropped silently.
        Dim strings As New SortedDictionary(Of String, Integer)(StringComparer.Ordinal)
        If values IsNot Nothing Then
            For Each pair In values
                If Not String.IsNullOrWhiteSpace(pair.Key) AndAlso pair.Value >= 0 AndAlso pair.Value <= MaximumHeight96 Then strings(pair.Key) = pair.Value
            Next
        End If
        Return JsonConvert.SerializeObject(strings, Formatting.None)
    End Function

End Class
