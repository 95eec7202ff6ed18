' Stores and reads a small per-company JSON policy (schema version, sign-in max-days ceiling,
' on-loss flag, update time) through the store's protected read and write calls. Write builds
' schema 1 and stores negative days as 0. Read parses through ParseObject, rejects any other
' schema version, clamps days to 0..36500, and returns Nothing on any failure other than
' out-of-memory. The ReadSignInPolicy overloads turn that into a SilaOfflineSignInPolicy, opening
' a store per company from folder and key; with several companies and none preselected they take
' the smallest positive ceiling. ParseObject is also used to read the device-state file.
Imports System.Text
Imports System.IO
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>Per-company owner policy file: login/policy.vrf — the sign-in max-days ceiling
''' and what runs automatically on loss. Small encrypted JSON, read at use.</summary>
Public NotInheritable Class VelratoOfflinePolicyFile

    Public Const FileName As String = "login/policy.vrf"
    Private Shared ReadOnly StrictUtf8 As New UTF8Encoding(encoderShouldEmitUTF8Identifier:=False, throwOnInvalidBytes:=True)

    Private Sub New()
    End Sub

    '# depth-hardened parse (no date guessing).
    Friend Shared Function ParseObject(ByVal text As String) As JObject
        ' Dates stay plain strings, so updated_utc reaches ParseUtc unchanged; input nested deeper
        ' than 4 makes Load throw, and Read's catch turns that into Nothing.
        Using reader As New JsonTextReader(New StringReader(text))
            reader.DateParseHandling = DateParseHandling.None
            reader.MaxDepth = 4
            Return JObject.Load(reader)
        End Using
    End Function

    Public Shared Sub Write(ByVal store As VelratoOfflineStore, ByVal maxDays As Integer, ByVal onLossAutomatic As Boolean)
        If store Is Nothing Then Return
        Dim obj As New JObject
        obj("v") = New JValue(1L)                                     '# schema
        ' CLng widens first so the Long overload of Math.Max is used; for example, -5 is stored as
        ' 0.
        obj("max_days") = New JValue(Math.Max(0L, CLng(maxDays)))
        ' on_loss is stored as the number 1 or 0 rather than a boolean, and Read treats only 1 as
        ' automatic.
        obj("on_loss") = New JValue(If(onLossAutomatic, 1L, 0L))
        obj("updated_utc") = New JValue(SilaOfflineLogin.FormatUtc(DateTime.UtcNow))
        store.WriteProtected(FileName, Encoding.UTF8.GetBytes(obj.ToString(Newtonsoft.Json.Formatting.None)))
    End Sub

    Public NotInheritable Class Values
        Public MaxDays As Integer
        Public OnLossAutomatic As Boolean
        Public UpdatedUtc As DateTime
    End Class

    ''' <summary>Null when the store is gone OR the file is missing/unreadable.</summary>
    Public Shared Function Read(ByVal store As VelratoOfflineStore) As Values
        If store Is Nothing Then Return Nothing
        Try
            Dim bytes = store.ReadProtected(FileName)
            If bytes Is Nothing Then Return Nothing
            Dim obj = ParseObject(StrictUtf8.GetString(bytes))
            ' A file whose version is not 1 is treated like a missing file.
            If obj.Value(Of Long)("v") <> 1L Then Return Nothing
            Return New Values With {
                .MaxDays = CInt(Math.Max(0L, Math.Min(36500L, obj.Value(Of Long)("max_days")))),
                .OnLossAutomatic = obj.Value(Of Long)("on_loss") = 1L,
                .UpdatedUtc = SilaOfflineLogin.ParseUtc(obj.Value(Of String)("updated_utc"))}
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return Nothing
        End Try
    End Function

    '# Convenience for the sign-in consumers: a policy (absent => 0 => "no hardcoded ceiling").
    Public Shared Function ReadSignInPolicy(ByVal store As VelratoOfflineStore) As SilaOfflineSignInPolicy
        Dim policy = Read(store)
        ' A missing store, missing file or failed read all give MaxDays 0, meaning no ceiling.
        Return New SilaOfflineSignInPolicy With {.MaxDays = If(policy Is Nothing, 0, policy.MaxDays)}
    End Function

    '# With several companies and none preselected, the effective ceiling is the smallest positive one.
    Public Shared Function ReadSignInPolicy(ByVal rootFolder As String, ByVal companies As SilaOfflineCompanyList,
                                            ByVal preselectCompanyKey As String, Optional ByVal machineHash As String = Nothing) As SilaOfflineSignInPolicy
        If companies Is Nothing OrElse companies.Companies.Count = 0 Then Return New SilaOfflineSignInPolicy
        ' A preselected key wins even if it is not among the listed companies.
        If Not String.IsNullOrEmpty(preselectCompanyKey) Then Return ReadSignInPolicy(rootFolder, preselectCompanyKey, machineHash)
        If companies.Companies.Count = 1 Then Return ReadSignInPolicy(rootFolder, companies.Companies(0).CompanyKey, machineHash)
        Dim effective As Integer = 0
        For Each company As SilaOfflineCompanyCard In companies.Companies
            Dim days As Integer = ReadSignInPolicy(rootFolder, company.CompanyKey, machineHash).MaxDays
            ' A zero ceiling is skipped as "none"; for example, ceilings 0, 30 and 14 give 14, and
            ' all zeros give 0.
            If days > 0 AndAlso (effective = 0 OrElse days < effective) Then effective = days
        Next
        Return New SilaOfflineSignInPolicy With {.MaxDays = effective}
    End Function

    '# Returns an empty policy when the store cannot be opened or read.
    Public Shared Function ReadSignInPolicy(ByVal rootFolder As String, ByVal companyKey As String, Optional ByVal machineHash As String = Nothing) As SilaOfflineSignInPolicy
        Dim openError As String = String.Empty
        Try
            ' With no machine hash the desk's TryOpenStore is used, otherwise OpenStoreAnyState;
            ' openError is not reported, and a Nothing store falls through to MaxDays 0.
            Using store As VelratoOfflineStore = If(String.IsNullOrEmpty(machineHash),
                                                 SilaOfflineDesk.TryOpenStore(rootFolder, companyKey, openError),
                                                 VelratoOfflineShell.OpenStoreAnyState(rootFolder, companyKey, machineHash, openError))
                Return ReadSignInPolicy(store)
            End Using
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            ' Any failure while opening or reading, except out-of-memory, gives a default policy.
            Return New SilaOfflineSignInPolicy
        End Try
    End Function

End Class
