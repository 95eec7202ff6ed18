Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' The offline login, kept on disk in the company folder. The protected files
''' there are the <c>company.card</c> (the company's details for the login
''' screen and, when known, the connected licence), the licence grant, seen and
''' answer files, the <c>login/clock.vrf</c> clock mark, and the per-user
''' verifiers in the <c>login/</c> folder (<c>[no].vrf</c>, and
''' <c>[no]-lock.vrf</c> while wrong attempts are counted).
''' </summary>
Public NotInheritable Class SilaOfflineLogin
    ''' <summary>This many wrong attempts lock the account for a while.</summary>
    Public Const LockAfterWrong As Integer = 5

    ''' <summary>The first wait (seconds); each further wrong attempt doubles it.</summary>
    Public Const BaseWaitSeconds As Integer = 30

    ''' <summary>The longest possible wait (seconds), fifteen minutes.</summary>
    Public Const MaxWaitSeconds As Integer = 900

    ''' <summary>
    ''' The clock may stand at most this many minutes behind the last known
    ''' clock before a sign-in counts as the clock having gone back.
    ''' </summary>
    Public Const ClockBackGraceMinutes As Integer = 10

    Private Const CardFileName As String = "company.card"
    ''' <summary>
    ''' This name matches no user file rule, so it is never listed as a user.
    ''' </summary>
    Private Const ClockMarkName As String = "login/clock.vrf"
    Private Const MaxNameLength As Integer = 100
    Private Const MaxCardTextLength As Integer = 200
    Private Const MaxStampLength As Integer = 512
    Private Const GrantFileName As String = "login/licence-grant.vrf"
    Private Const SeenFileName As String = "login/licence-seen.vrf"

    ''' <summary>The largest <c>block_days</c> a grant may carry.</summary>
    Public Const MaxGrantBlockDays As Integer = 365

    Private Const AnswersFileName As String = "login/licence-answers.vrf"

    ''' <summary>The most answers a recorded answer set may carry.</summary>
    Private Const MaxAnswers As Integer = 200

    ''' <summary>The <see cref="PrepareVerifier"/> results.</summary>
    Public Const PrepareCreated As String = "created"
    Public Const PrepareReplaced As String = "replaced"
    Public Const PrepareKept As String = "kept"
    Public Const PrepareEmpty As String = "empty"

    ''' <summary>
    ''' 19 digits is the longest decimal form of a positive Long. Names such as "7-lock.vrf" or
    ''' "clock.vrf" do not match.
    ''' </summary>
    Private Shared ReadOnly UserFileRule As Regex = New Regex("^[0-9]{1,19}\.vrf$", RegexOptions.CultureInvariant)
    ''' <summary>
    ''' Invalid UTF-8 throws rather than being read with replacement characters, so a damaged file
    ''' fails to read instead of yielding altered text.
    ''' </summary>
    Private Shared ReadOnly StrictUtf8 As UTF8Encoding = New UTF8Encoding(encoderShouldEmitUTF8Identifier:=False, throwOnInvalidBytes:=True)

    ''' <summary>Not creatable: static API only.</summary>
    Private Sub New()
    End Sub

    ''' <summary>The canonical timestamp: UTC, whole seconds, with a trailing <c>Z</c>.</summary>
    Public Shared Function FormatUtc(ByVal value As Date) As String
        ' ToUniversalTime treats an Unspecified kind as local time. A moment meant as UTC must
        ' carry Kind Utc (as AsUtc gives) to be stored unchanged.
        Return value.ToUniversalTime().ToString("yyyy-MM-dd'T'HH:mm:ss'Z'", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Reads a moment stored by <see cref="FormatUtc"/>. Anything
    ''' shaped otherwise reads as <c>Date.MinValue</c>.</summary>
    Public Shared Function ParseUtc(ByVal text As String) As Date
        Dim value As DateTime
        ' Both styles together yield a value of Kind Utc, equal to the stored text. Worked
        ' example: a stored time of 12:00:00Z reads back as 12:00:00 UTC.
        If DateTime.TryParseExact(If(text, String.Empty), "yyyy-MM-dd'T'HH:mm:ss'Z'", CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal, value) Then
            ParseUtc = value
        Else
            ParseUtc = DateTime.MinValue
        End If
    End Function

    ''' <summary>A JSON object from bounded text, without date handling.</summary>
    Private Shared Function LoadObject(ByVal text As String) As JObject
        Using reader As New JsonTextReader(New StringReader(text))
            ' Timestamps stay strings, so Value(Of String) returns the exact text ParseUtc expects
            ' instead of a converted date.
            reader.DateParseHandling = DateParseHandling.None
            reader.MaxDepth = 6

            Dim loaded As JObject = JObject.Load(reader)
            ' Anything after the first object makes the file unreadable.
            If reader.Read() Then Throw New InvalidDataException("trailing")     'trailing content

            Return loaded
        End Using
    End Function

    ''' <summary>
    ''' Writes the company card: this machine's company details for the login
    ''' screen.
    ''' </summary>
    ''' <exception cref="InvalidOperationException">The store is not provisioned.</exception>
    Public Shared Sub RememberCompany(
                      ByVal store As VelratoOfflineStore,
                      ByVal displayName As String,
                      ByVal server As String,
                      ByVal database As String,
                      ByVal companyId As String)
        RememberCompanyWithLicence(store, displayName, server, database, companyId, Nothing)
    End Sub

    ''' <summary>
    ''' Writes the card as <see cref="RememberCompany"/>, naming the connected
    ''' cloud licence when <paramref name="licence"/> is provided and complete.
    ''' </summary>
    Public Shared Sub RememberCompanyWithLicence(
                      ByVal store As VelratoOfflineStore,
                      ByVal displayName As String,
                      ByVal server As String,
                      ByVal database As String,
                      ByVal companyId As String,
                      ByVal licence As SilaOfflineLicenceFacts)

        If store Is Nothing Then Throw New ArgumentException("store")
        If Not store.IsProvisioned Then Throw New InvalidOperationException("The store is not provisioned.")

        Dim card As New JObject()
        card("v") = New JValue(1L)
        card("name") = New JValue(ClipText(displayName, MaxCardTextLength))
        card("server") = New JValue(ClipText(server, MaxCardTextLength))
        card("database") = New JValue(ClipText(database, MaxCardTextLength))
        card("company_id") = New JValue(ClipText(companyId, MaxCardTextLength))
        card("updated_utc") = New JValue(FormatUtc(Date.UtcNow))

        ' An incomplete licence writes no lic_ fields, and the card then reads back with no
        ' licence.
        If licence IsNot Nothing AndAlso licence.IsComplete() Then
            card("lic_route") = New JValue(licence.Route)
            ' The reader parses these with the same "D" format.
            card("lic_business") = New JValue(licence.BusinessId.ToString("D", CultureInfo.InvariantCulture))
            card("lic_association") = New JValue(licence.AssociationId.ToString("D", CultureInfo.InvariantCulture))
            card("lic_product") = New JValue(ClipText(licence.Product, MaxCardTextLength))
        End If

        ' The card is written straight to disk through WriteFileAtomic and
        ' VelratoOfflineCrypto.Protect. TryReadCardFile unprotects it the same way.
        WriteFileAtomic(Path.Combine(store.Folder, CardFileName),
                        VelratoOfflineCrypto.Protect(Encoding.UTF8.GetBytes(VelratoOfflineCanonicalJson.Write(card))))

    End Sub

    ''' <summary>
    ''' The company card of this store, or nothing when there is none or it
    ''' cannot be read.
    ''' </summary>
    Public Shared Function TryReadCompanyCard(ByVal store As VelratoOfflineStore) As SilaOfflineCompanyCard
        If store Is Nothing Then Return Nothing

        ' The company key is the folder's name.
        Dim card As SilaOfflineCompanyCard = TryReadCardFile(Path.Combine(store.Folder, CardFileName),
                                                             Path.GetFileName(store.Folder))

        'a licence grant recorded for another device is not honoured here
        If card IsNot Nothing AndAlso card.LicenceGrant IsNot Nothing Then
            Dim device As SilaOfflineDeviceInfo = store.Device
            ' The device keys are compared ordinally. A store without device information drops any
            ' grant.
            If device Is Nothing OrElse Not String.Equals(device.DeviceKey, card.LicenceGrant.DeviceKey, StringComparison.Ordinal) Then
                card.LicenceGrant = Nothing
            End If
        End If

        Return card

    End Function

    ''' <summary>
    ''' Reads a company card file without a store.
    ''' </summary>
    Private Shared Function TryReadCardFile(ByVal filePath As String, ByVal companyKey As String) As SilaOfflineCompanyCard
        Try
            If Not File.Exists(filePath) Then Return Nothing

            Dim card As JObject = LoadObject(StrictUtf8.GetString(VelratoOfflineCrypto.Unprotect(File.ReadAllBytes(filePath))))
            ' Any version other than 1 is not read.
            If card.Value(Of Long)("v") <> 1L Then Return Nothing

            Dim read As New SilaOfflineCompanyCard()
            read.CompanyKey = companyKey
            read.DisplayName = card.Value(Of String)("name")
            read.Server = card.Value(Of String)("server")
            read.Database = card.Value(Of String)("database")
            read.CompanyId = card.Value(Of String)("company_id")
            read.UpdatedUtc = ParseUtc(card.Value(Of String)("updated_utc"))
            ' A card missing any of the four fields is not read, and the company list counts it as
            ' skipped.
            If read.DisplayName Is Nothing OrElse read.Server Is Nothing _
                                    OrElse read.Database Is Nothing OrElse read.CompanyId Is Nothing Then Return Nothing
            read.Licence = ReadLicenceFacts(card)

            'the grant files sit in the same folder as the card
            read.LicenceGrant = TryReadLicenceGrant(Path.GetDirectoryName(filePath), companyKey)

            Return read

        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return Nothing

        End Try
    End Function

    ''' <summary>
    ''' The connected licence the card names, or nothing.
    ''' </summary>
    Private Shared Function ReadLicenceFacts(ByVal o As JObject) As SilaOfflineLicenceFacts
        Try
            Dim route As String = o.Value(Of String)("lic_route")
            If route Is Nothing Then Return Nothing

            Dim businessId As Guid
            If Not Guid.TryParseExact(If(o.Value(Of String)("lic_business"), String.Empty), "D", businessId) Then Return Nothing

            Dim associationId As Guid
            If Not Guid.TryParseExact(If(o.Value(Of String)("lic_association"), String.Empty), "D", associationId) Then Return Nothing

            Dim read As New SilaOfflineLicenceFacts()
            read.Route = route
            read.BusinessId = businessId
            read.AssociationId = associationId
            read.Product = If(o.Value(Of String)("lic_product"), String.Empty)
            Return If(read.IsComplete(), read, Nothing)

        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return Nothing

        End Try
    End Function

    ''' <summary>
    ''' Every company folder under <paramref name="rootFolder"/> with a
    ''' readable card. The list never errors: it holds what could be read and
    ''' counts what could not.
    ''' </summary>
    Public Shared Function ListProvisionedCompanies(ByVal rootFolder As String) As SilaOfflineCompanyList
        Dim list As New SilaOfflineCompanyList()
        If String.IsNullOrWhiteSpace(rootFolder) Then Return list

        Try
            If Not Directory.Exists(rootFolder) Then Return list

            For Each folder As String In Directory.GetDirectories(rootFolder)
                Dim key As String = Path.GetFileName(folder)
                Dim card As SilaOfflineCompanyCard = TryReadCardFile(Path.Combine(folder, CardFileName), key)
                If card Is Nothing Then
                    list.Skipped += 1

                Else
                    list.Companies.Add(card)

                End If
            Next

            ' The list is sorted only after the loop. An I/O error during the loop leaves the
            ' companies read so far in folder order.
            list.Companies.Sort(Function(a, b) String.Compare(a.DisplayName, b.DisplayName, StringComparison.CurrentCultureIgnoreCase))         'language-aware alphabetical

        Catch ex As IOException
            'the list keeps what was read

        Catch ex As UnauthorizedAccessException
            'the list keeps what was read

        End Try

        Return list

    End Function

    ''' <summary>
    ''' Records that the named licence was confirmed at
    ''' <paramref name="confirmedUtc"/>, valid until
    ''' <paramref name="licenceUntilUtc"/>. A licence with an unknown route or
    ''' time source, out-of-range dates or days, or without a machine hash or
    ''' device key withdraws the grant instead.
    ''' </summary>
    ''' <exception cref="ArgumentException">A missing store.</exception>
    ''' <exception cref="InvalidOperationException">The store is not provisioned.</exception>
    Public Shared Sub RecordLicenceGrant(
                      ByVal store As VelratoOfflineStore,
                      ByVal licence As SilaOfflineLicenceFacts,
                      ByVal confirmedUtc As Date,
                      ByVal timeSource As String,
                      ByVal licenceUntilUtc As DateTime?,
                      ByVal warningDays As Integer,
                      ByVal blockDays As Integer,
                      ByVal machineHash As String)


        If store Is Nothing Then Throw New ArgumentException("store")
        If Not store.IsProvisioned Then Throw New InvalidOperationException("The store is not provisioned.")
        Dim device As SilaOfflineDeviceInfo = store.Device
        ' Whole seconds, so the stored text and the in-memory moment compare equal.
        Dim confirmed As Date = TruncateToSecond(AsUtc(confirmedUtc))

        ' AndAlso binds tighter than OrElse, so each pair of route or time-source tests is one
        ' condition. Worked numbers: warningDays 7 with blockDays 14 is accepted, while 14 with
        ' 14, or any block over 365, is refused. Both dates must fall in the years 2000 to 8999.
        Dim refuse As Boolean = licence Is Nothing OrElse Not licence.IsComplete() _
                       OrElse licence.Route <> "legacy" AndAlso licence.Route <> "cloud" _
                       OrElse timeSource <> "server" AndAlso timeSource <> "licence-clock" _
                       OrElse confirmed.Year < 2000 OrElse confirmed.Year >= 9000 _
                       OrElse warningDays < 0 OrElse blockDays <= warningDays OrElse blockDays > MaxGrantBlockDays _
                       OrElse String.IsNullOrEmpty(machineHash) OrElse device Is Nothing OrElse String.IsNullOrEmpty(device.DeviceKey) _
                       OrElse licenceUntilUtc.HasValue AndAlso (AsUtc(licenceUntilUtc.Value).Year < 2000 OrElse AsUtc(licenceUntilUtc.Value).Year >= 9000)

        If refuse Then
            ' A refused grant withdraws any earlier one instead of leaving it in force.
            WithdrawLicenceGrant(store)
            Return
        End If

        'the seen file is written before the grant
        WriteSeen(store, confirmed)

        ' A grant is read only together with a seen file. Writing the seen mark first means a new
        ' grant never becomes readable without one. The mark is reset to the confirmation time
        ' here, even when it stood later before.
        Dim grant As New JObject()
        grant("v") = New JValue(1L)
        grant("state") = New JValue("granted")
        grant("route") = New JValue(licence.Route)
        grant("confirmed_utc") = New JValue(FormatUtc(confirmed))
        grant("source") = New JValue(timeSource)
        ' An empty until_utc means the licence names no end. A missing field makes the reader
        ' refuse the whole grant.
        grant("until_utc") = New JValue(If(licenceUntilUtc.HasValue, FormatUtc(TruncateToSecond(AsUtc(licenceUntilUtc.Value))), String.Empty))
        grant("business") = New JValue(licence.BusinessId.ToString("D", CultureInfo.InvariantCulture))
        grant("machine") = New JValue(machineHash)
        grant("device_key") = New JValue(device.DeviceKey)
        grant("company_key") = New JValue(Path.GetFileName(store.Folder))
        grant("warning_days") = New JValue(CLng(warningDays))
        grant("block_days") = New JValue(CLng(blockDays))

        'the store's last sequence number at the time of the grant
        grant("entry_seq") = New JValue(store.LastSeq)

        store.WriteProtected(GrantFileName, PlainJson(grant))

    End Sub

    ''' <summary>
    ''' Withdraws the grant by overwriting the grant file with state
    ''' <c>none</c>, never by deleting it.
    ''' </summary>
    Public Shared Sub WithdrawLicenceGrant(ByVal store As VelratoOfflineStore)
        If store Is Nothing Then Throw New ArgumentException("store")
        If Not store.IsProvisioned Then Throw New InvalidOperationException("The store is not provisioned.")

        'a file that is not there has nothing to withdraw
        If Not File.Exists(Path.Combine(store.Folder, GrantFileName.Replace("/"c, "\"c))) Then Return

        ' The reader honours only state "granted", so this record makes TryReadLicenceGrant return
        ' nothing while the file stays in place.
        Dim grant As New JObject()
        grant("v") = New JValue(1L)
        grant("state") = New JValue("none")

        store.WriteProtected(GrantFileName, PlainJson(grant))

    End Sub

    ''' <summary>
    ''' Moves the seen mark of a readable grant forward to
    ''' <paramref name="nowUtc"/> (or the newest entry's capture time), never
    ''' beyond the grant's confirmation plus its block days and never back.
    ''' </summary>
    Public Shared Sub MarkLicenceSeen(ByVal store As VelratoOfflineStore, ByVal nowUtc As Date)
        Try
            ' Every failure is swallowed, so a sign-in never fails because of the licence files.
            If store Is Nothing OrElse Not store.IsProvisioned Then Return        'never blocks anything

            Dim grant As SilaOfflineLicenceGrant = TryReadLicenceGrant(store.Folder, Path.GetFileName(store.Folder))
            If grant Is Nothing Then Return

            Dim confirmed As Date = TruncateToSecond(AsUtc(nowUtc))

            'a newer entry than the grant may carry a later moment
            If store.LastSeq > grant.EntrySeq Then
                ' Only an entry stored after the grant can move the seen mark past the given time.
                Dim entry As SilaOfflineStoredEntry = store.ReadEntry(store.LastSeq)
                If entry IsNot Nothing AndAlso entry.Entry IsNot Nothing _
                       AndAlso entry.Entry.CapturedUtc > confirmed Then
                    confirmed = TruncateToSecond(AsUtc(entry.Entry.CapturedUtc))
                End If
            End If

            'never beyond the confirmation's block days
            Dim limit As Date = grant.ConfirmedUtc.AddDays(grant.BlockDays)
            ' Worked numbers: a grant confirmed on day 0 with 30 block days never has its seen
            ' mark moved past day 30.
            If confirmed > limit Then confirmed = limit

            ' Equal or earlier moments write nothing, so the mark never moves back here.
            If confirmed > grant.SeenUtc Then WriteSeen(store, confirmed)

        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            'never blocks anything

        End Try
    End Sub

    Private Shared Sub WriteSeen(ByVal store As VelratoOfflineStore, ByVal utc As Date)
        Dim seen As New JObject()
        seen("v") = New JValue(1L)
        seen("company_key") = New JValue(Path.GetFileName(store.Folder))
        seen("seen_utc") = New JValue(FormatUtc(utc))

        store.WriteProtected(SeenFileName, PlainJson(seen))

    End Sub

    ''' <summary>
    ''' The granted licence with its seen mark, both files verified and bound
    ''' to <paramref name="companyKey"/>; nothing when either is missing or
    ''' does not check out.
    ''' </summary>
    Public Shared Function TryReadLicenceGrant(ByVal companyFolder As String, ByVal companyKey As String) As SilaOfflineLicenceGrant
        Try
            If String.IsNullOrWhiteSpace(companyFolder) OrElse String.IsNullOrEmpty(companyKey) Then Return Nothing

            ' Protected names use "/", as passed to WriteProtected. The path on disk needs "\" for
            ' Path.Combine.
            Dim grantPath As String = Path.Combine(companyFolder, GrantFileName.Replace("/"c, "\"c))
            Dim seenPath As String = Path.Combine(companyFolder, SeenFileName.Replace("/"c, "\"c))
            If Not File.Exists(grantPath) OrElse Not File.Exists(seenPath) Then Return Nothing

            Dim grant As JObject = LoadObject(StrictUtf8.GetString(VelratoOfflineCrypto.Unprotect(File.ReadAllBytes(grantPath))))
            If grant.Value(Of Long)("v") <> 1L OrElse grant.Value(Of String)("state") <> "granted" Then Return Nothing

            Dim businessId As Guid
            If Not Guid.TryParseExact(If(grant.Value(Of String)("business"), String.Empty), "D", businessId) Then Return Nothing

            Dim read As New SilaOfflineLicenceGrant()
            read.Route = If(grant.Value(Of String)("route"), String.Empty)
            read.ConfirmedUtc = ParseUtc(grant.Value(Of String)("confirmed_utc"))
            read.TimeSource = If(grant.Value(Of String)("source"), String.Empty)
            read.BusinessId = businessId
            read.Machine = If(grant.Value(Of String)("machine"), String.Empty)
            read.DeviceKey = If(grant.Value(Of String)("device_key"), String.Empty)
            read.CompanyKey = If(grant.Value(Of String)("company_key"), String.Empty)
            ' A value beyond the Integer range makes CInt throw, which is caught and reads as no
            ' grant.
            read.WarningDays = CInt(grant.Value(Of Long)("warning_days"))
            read.BlockDays = CInt(grant.Value(Of Long)("block_days"))
            read.EntrySeq = grant.Value(Of Long)("entry_seq")

            Dim until As String = grant.Value(Of String)("until_utc")
            ' Absent is refused, and empty means no end date.
            If until Is Nothing Then Return Nothing

            If until.Length > 0 Then
                Dim parsedUntil As DateTime = ParseUtc(until)
                If parsedUntil = DateTime.MinValue Then Return Nothing
                read.LicenceUntilUtc = parsedUntil

            End If

            If read.ConfirmedUtc = DateTime.MinValue OrElse read.Machine.Length = 0 OrElse read.DeviceKey.Length = 0 _
                                    OrElse Not String.Equals(read.CompanyKey, companyKey, StringComparison.Ordinal) _
                                    OrElse read.EntrySeq < 0L Then

                Return Nothing
            End If

            Dim seen As JObject = LoadObject(StrictUtf8.GetString(VelratoOfflineCrypto.Unprotect(File.ReadAllBytes(seenPath))))

            ' The seen file must name the same company key, so seen files from another folder are
            ' not combined with this grant.
            If seen.Value(Of Long)("v") <> 1L OrElse Not String.Equals(seen.Value(Of String)("company_key"), companyKey, StringComparison.Ordinal) Then Return Nothing

            read.SeenUtc = ParseUtc(seen.Value(Of String)("seen_utc"))
            If read.SeenUtc = DateTime.MinValue Then Return Nothing

            Return read

        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return Nothing

        End Try
    End Function

    ''' <summary>
    ''' Records the name-to-boolean answers of the connected licence. An empty
    ''' or oversized set, or one with a missing or too long name, records
    ''' nothing and leaves the previous file in place.
    ''' </summary>
    ''' <exception cref="ArgumentException">A missing store.</exception>
    ''' <exception cref="InvalidOperationException">The store is not provisioned.</exception>
    Public Shared Sub RecordLicenceAnswers(ByVal store As VelratoOfflineStore, ByVal answers As IDictionary(Of String, Boolean))
        If store Is Nothing Then Throw New ArgumentException("store")
        If Not store.IsProvisioned Then Throw New InvalidOperationException("The store is not provisioned.")
        ' An empty or oversized set returns before anything is written, so the previous answers
        ' stay.
        If answers Is Nothing OrElse answers.Count = 0 OrElse answers.Count > MaxAnswers Then Return

        Dim answerSet As JObject = New JObject()
        For Each pair As KeyValuePair(Of String, Boolean) In answers
            ' One bad name returns from inside the loop, so nothing of the set is written.
            If pair.Key Is Nothing OrElse pair.Key.Length > MaxNameLength Then Return

            answerSet(pair.Key) = New JValue(pair.Value)
        Next

        Dim answersRecord As New JObject()
        answersRecord("v") = New JValue(1L)
        answersRecord("company_key") = New JValue(Path.GetFileName(store.Folder))
        answersRecord("recorded_utc") = New JValue(FormatUtc(Date.UtcNow))
        answersRecord("answers") = answerSet

        store.WriteProtected(AnswersFileName, PlainJson(answersRecord))

    End Sub

    ''' <summary>
    ''' The recorded licence answers, verified and bound to
    ''' <paramref name="companyKey"/>: one value that is not a boolean voids
    ''' the whole set.
    ''' </summary>
    Public Shared Function TryReadLicenceAnswers(ByVal companyFolder As String, ByVal companyKey As String) As Dictionary(Of String, Boolean)
        Try
            If String.IsNullOrWhiteSpace(companyFolder) OrElse String.IsNullOrEmpty(companyKey) Then Return Nothing

            Dim answersFile As String = Path.Combine(companyFolder, AnswersFileName.Replace("/"c, "\"c))
            If Not File.Exists(answersFile) Then Return Nothing

            Dim answersRecord As JObject = LoadObject(StrictUtf8.GetString(VelratoOfflineCrypto.Unprotect(File.ReadAllBytes(answersFile))))
            If answersRecord.Value(Of Long)("v") <> 1L OrElse Not String.Equals(answersRecord.Value(Of String)("company_key"), companyKey, StringComparison.Ordinal) Then Return Nothing

            Dim answerSet As JObject = TryCast(answersRecord("answers"), JObject)
            ' The read applies the same size limit as the write: 1 to 200 answers.
            If answerSet Is Nothing OrElse answerSet.Count = 0 OrElse answerSet.Count > MaxAnswers Then Return Nothing

            Dim read As New Dictionary(Of String, Boolean)(StringComparer.Ordinal)
            For Each element As JProperty In answerSet.Properties()
                If element.Value.Type <> JTokenType.[Boolean] Then Return Nothing     'a value that is not a boolean voids the whole set

                read(element.Name) = CBool(CType(element.Value, JValue).Value)

            Next

            Return read
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return Nothing

        End Try
    End Function

    ''' <summary>
    ''' A universal time: a local one is converted, an unspecified one is
    ''' taken as UTC.
    ''' </summary>
    Private Shared Function AsUtc(ByVal value As Date) As Date
        If value.Kind = DateTimeKind.Local Then
            Return value.ToUniversalTime()

        Else
            ' An Unspecified value is relabelled as UTC, not converted, so its clock reading stays
            ' the same.
            Return Date.SpecifyKind(value, DateTimeKind.Utc)

        End If
    End Function

    ''' <summary>
    ''' Writes (or rewrites) the user's login file after an online sign-in:
    ''' a fresh verifier, the permissions stamp, and this machine marked as the
    ''' one the user last signed in online on.
    ''' </summary>
    ''' <exception cref="ArgumentException">A missing store, a missing user
    ''' number, a missing user name, or a missing password.</exception>
    ''' <exception cref="InvalidOperationException">The store is not provisioned.</exception>
    Public Shared Sub RefreshVerifier(
                      ByVal store As VelratoOfflineStore,
                      ByVal userNo As Long,
                      ByVal userName As String,
                      ByVal password As String,
                      ByVal permissionsStamp As String,
                      Optional ByVal nowUtc As Date = Nothing)


        If store Is Nothing Then Throw New ArgumentException("store")
        If Not store.IsProvisioned Then Throw New InvalidOperationException("The store is not provisioned.")
        If userNo <= 0 Then Throw New ArgumentException("user number")
        If userName Is Nothing Then Throw New ArgumentException("user name")
        If String.IsNullOrEmpty(password) Then Throw New ArgumentException("password")
        ' Nothing for a Date is Date.MinValue, so an explicit MinValue also means "now".
        If nowUtc = Nothing Then nowUtc = Date.UtcNow

        nowUtc = TruncateToSecond(nowUtc)
        Dim device As SilaOfflineDeviceInfo = store.Device
        ' The earlier record keeps its CreatedUtc. A damaged file is moved aside here and the user
        ' is treated as new.
        Dim existing As UserRecord = TryReadUser(store, userNo)

        ' The verifier is bound to the context of company folder name, user number and device key,
        ' with 210000 iterations. TrySignIn and PrepareVerifier rebuild that context from the same
        ' three values, so all of them must change together.
        Dim verifier As VelratoOfflineVerifier = VelratoOfflineCrypto.CreateVerifier(
                                                   password, ContextFor(store, userNo, device.DeviceKey),
                                                   210000)

        Dim record As New UserRecord() With {
                     .UserNo = userNo,
                     .UserName = ClipText(userName.Trim(), MaxNameLength),
                     .PermissionsStamp = ClipText(If(permissionsStamp, String.Empty), MaxStampLength),
                     .Verifier = verifier,
                     .CreatedUtc = If(existing IsNot Nothing, existing.CreatedUtc, nowUtc),
                     .LastOnlineUtc = nowUtc,
                     .OnlineHere = True}

        store.WriteProtected(UserFileName(userNo), PlainJson(record.ToJObject()))
        ' The clock mark follows every verifier write, so a later offline sign-in can measure the
        ' clock against this moment.
        RememberClock(store, nowUtc)

    End Sub

    ''' <summary>
    ''' Prepares the user's login file for <paramref name="password"/>: an
    ''' empty password removes the user; a password the existing verifier
    ''' already accepts keeps it; otherwise a new verifier is created. The
    ''' result names what happened (<see cref="PrepareCreated"/>,
    ''' <see cref="PrepareReplaced"/>, <see cref="PrepareKept"/>,
    ''' <see cref="PrepareEmpty"/>).
    ''' </summary>
    ''' <exception cref="ArgumentException">A missing store or user no.</exception>
    ''' <exception cref="InvalidOperationException">The store is not provisioned.</exception>
    Public Shared Function PrepareVerifier(
                      ByVal store As VelratoOfflineStore,
                      ByVal userNo As Long,
                      ByVal userName As String,
                      ByVal password As String,
                      Optional ByVal nowUtc As Date = Nothing) As String

        If store Is Nothing Then Throw New ArgumentException("store")
        If Not store.IsProvisioned Then Throw New InvalidOperationException("The store is not provisioned.")
        If userNo <= 0 Then Throw New ArgumentException("user number")
        If nowUtc = Nothing Then nowUtc = Date.UtcNow
        nowUtc = TruncateToSecond(nowUtc)
        If String.IsNullOrEmpty(password) Then
            RemoveUser(store, userNo)
            Return PrepareEmpty

        End If

        Dim device As SilaOfflineDeviceInfo = store.Device
        Dim existing As UserRecord = TryReadUser(store, userNo)
        Dim context() As Byte = ContextFor(store, userNo, device.DeviceKey)
        Dim verifier As VelratoOfflineVerifier
        Dim result As String

        ' A password the existing verifier already accepts keeps its salt and hash, so no new
        ' verifier work is done and the file content stays the same.
        If existing IsNot Nothing AndAlso VelratoOfflineCrypto.VerifyPassword(password, context, existing.Verifier) Then
            verifier = existing.Verifier
            result = PrepareKept

        Else
            verifier = VelratoOfflineCrypto.CreateVerifier(password, context, 210000)
            result = If(existing Is Nothing, PrepareCreated, PrepareReplaced)

        End If

        Dim record As New UserRecord() With {
                     .UserNo = userNo,
                     .UserName = ClipText(If(userName, String.Empty).Trim(), MaxNameLength),
                     .PermissionsStamp = If(existing IsNot Nothing, existing.PermissionsStamp, String.Empty),
                     .Verifier = verifier,
                     .CreatedUtc = If(existing IsNot Nothing, existing.CreatedUtc, nowUtc),
                     .LastOnlineUtc = nowUtc,
                     .OnlineHere = existing IsNot Nothing AndAlso existing.OnlineHere}

        store.WriteProtected(UserFileName(userNo), PlainJson(record.ToJObject()))
        ' LastOnlineUtc is set to now here as well, which restarts the days-since-online count
        ' used by TrySignIn.
        RememberClock(store, nowUtc)

        Return result
    End Function

    ''' <summary>
    ''' Removes a user's verifier and lock file. True when a verifier was
    ''' there.
    ''' </summary>
    Public Shared Function RemoveUser(ByVal store As VelratoOfflineStore, ByVal userNo As Long) As Boolean
        If store Is Nothing Then Throw New ArgumentException("store")
        If userNo <= 0 Then Return False

        ' The lock file goes too, so a user created again starts with no wrong attempts.
        Dim userPath As String = Path.Combine(store.Folder, UserFileName(userNo).Replace("/"c, "\"c))
        Dim removed As Boolean = File.Exists(userPath)
        If removed Then File.Delete(userPath)

        Dim lockPath As String = Path.Combine(store.Folder, LockFileName(userNo).Replace("/"c, "\"c))
        If File.Exists(lockPath) Then File.Delete(lockPath)

        Return removed
    End Function

    ''' <summary>Every user of this machine with an offline login file, by user
    ''' number, sorted.</summary>
    Public Shared Function ListUserNumbers(ByVal store As VelratoOfflineStore) As List(Of Long)
        Dim numbers As New List(Of Long)
        If store Is Nothing Then Return numbers

        For Each file As String In ListLoginFiles(store)
            Dim userNo As Long
            ' NumberStyles.None admits digits only. The file rule has already limited names to 1
            ' to 19 digits.
            If Long.TryParse(Path.GetFileNameWithoutExtension(file), NumberStyles.None, CultureInfo.InvariantCulture, userNo) AndAlso userNo > 0 Then numbers.Add(userNo)
        Next

        numbers.Sort()
        Return numbers
    End Function

    ''' <summary>Every user of this machine with a readable login file, sorted
    ''' by user name. A user whose file cannot be read is left out.</summary>
    Public Shared Function ListUsers(ByVal store As VelratoOfflineStore) As List(Of SilaOfflineLoginUser)
        Dim users As New List(Of SilaOfflineLoginUser)
        If store Is Nothing Then Return users

        For Each file As String In ListLoginFiles(store)
            Dim userNo As Long
            If Not Long.TryParse(Path.GetFileNameWithoutExtension(file), NumberStyles.None, CultureInfo.InvariantCulture, userNo) OrElse userNo <= 0 Then Continue For

            Dim record As UserRecord = TryReadUser(store, userNo)
            If record Is Nothing Then Continue For

            Dim listed As New SilaOfflineLoginUser()
            listed.UserNo = record.UserNo
            ' Sorting and display use the trimmed name.
            listed.UserName = record.UserName.Trim()
            users.Add(listed)

        Next

        users.Sort(Function(a, b)           'alphabetical, ties in number order
                       Dim cmp As Integer = String.Compare(a.UserName, b.UserName, StringComparison.CurrentCultureIgnoreCase)
                       If cmp = 0 Then Return a.UserNo.CompareTo(b.UserNo)

                       Return cmp
                   End Function)

        Return users
    End Function

    ''' <summary>
    ''' True when the user's login file records that the user last signed in
    ''' online on this machine.
    ''' </summary>
    Public Shared Function SignedInOnlineHere(ByVal store As VelratoOfflineStore, ByVal userNo As Long) As Boolean
        If store Is Nothing OrElse userNo <= 0 Then Return False

        Dim record As UserRecord = TryReadUser(store, userNo)
        Return record IsNot Nothing AndAlso record.OnlineHere
    End Function

    ''' <summary>The user's verifier file exists.</summary>
    Public Shared Function HasUser(ByVal store As VelratoOfflineStore, ByVal userNo As Long) As Boolean
        If store Is Nothing OrElse userNo <= 0 Then Return False

        Return File.Exists(Path.Combine(store.Folder, UserFileName(userNo).Replace("/"c, "\"c)))

    End Function

    Private Shared Function ContextFor(ByVal store As VelratoOfflineStore, ByVal userNo As Long, ByVal deviceKey As String) As Byte()
        Return VelratoOfflineCrypto.BuildContext(Path.GetFileName(store.Folder), userNo, deviceKey)         'company folder, user and device
    End Function

    Private Shared Function UserFileName(ByVal userNo As Long) As String
        Return "login/" & userNo.ToString(CultureInfo.InvariantCulture) & ".vrf"
    End Function

    Private Shared Function LockFileName(ByVal userNo As Long) As String
        ' The administrator uses number 0. User numbers are always above 0, so "0-lock.vrf" never
        ' clashes with a user's lock.
        Return "login/" & userNo.ToString(CultureInfo.InvariantCulture) & "-lock.vrf"
    End Function

    ''' <summary>
    ''' Remembers the latest moment a login was seen, so a later sign-in can
    ''' tell a clock that went back.
    ''' </summary>
    Private Shared Sub RememberClock(ByVal store As VelratoOfflineStore, ByVal utc As Date)
        ' The mark only ever moves forward. A sign-in made on a clock that went back never lowers
        ' it.
        If utc <= KnownClock(store) Then Return

        Dim note As New JObject()
        note("v") = New JValue(1L)
        note("known_utc") = New JValue(FormatUtc(utc))
        store.WriteProtected(ClockMarkName, PlainJson(note))
    End Sub

    ''' <summary>The latest clock this machine has recorded, or
    ''' <c>Date.MinValue</c> when none can be read.</summary>
    Private Shared Function KnownClock(ByVal store As VelratoOfflineStore) As Date
        Try
            Dim raw() As Byte = store.ReadProtected(ClockMarkName)
            ' Nothing for a Date is Date.MinValue, which callers read as "no known clock".
            If raw Is Nothing Then Return Nothing

            Dim note As JObject = LoadObject(StrictUtf8.GetString(raw))
            Return If(note.Value(Of Long)("v") <> 1L, Nothing, ParseUtc(note.Value(Of String)("known_utc")))
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            Return Nothing      'never raises
        End Try
    End Function

    ''' <summary>
    ''' Signs a user in offline by user number or name and password, with the
    ''' wrong-attempt lock, the clock-back check and the policy's limit on
    ''' days since the last online sign-in.
    ''' </summary>
    Public Shared Function TrySignIn(
                      ByVal store As VelratoOfflineStore,
                      ByVal userNameOrNo As String,
                      ByVal password As String,
                      ByVal nowUtc As Date,
                      Optional ByVal policy As SilaOfflineSignInPolicy = Nothing) As SilaOfflineSignInResult

        Dim result As New SilaOfflineSignInResult()
        Dim clock As Date
        If policy Is Nothing Then policy = New SilaOfflineSignInPolicy()

        nowUtc = TruncateToSecond(nowUtc)
        If store Is Nothing Then
            result.Status = SilaOfflineSignInStatus.StoreUnavailable
            result.Reason = "no-store"
            Return result

        End If

        If Not store.IsProvisioned Then
            result.Status = SilaOfflineSignInStatus.NotProvisioned
            Return result

        End If

        Dim device As SilaOfflineDeviceInfo = store.Device
        Dim input As String = If(userNameOrNo, String.Empty).Trim()
        Dim record As UserRecord = Nothing
        Try
            record = ResolveUser(store, input)
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            result.Status = SilaOfflineSignInStatus.StoreUnavailable
            result.Reason = "io"
            Return result
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            result.Status = SilaOfflineSignInStatus.StoreUnavailable
            result.Reason = "read"
            Return result

        End Try

        ' The dummy verifier uses the same iteration count as real verifiers and is checked
        ' against user number 0's context. An unknown name therefore takes about as long to answer
        ' as a wrong password.
        If record Is Nothing Then         'user unknown
            'an unknown user costs the same verification work as a known one
            Dim dummy As VelratoOfflineVerifier = New VelratoOfflineVerifier()
            dummy.Iterations = 210000
            dummy.Salt = VelratoOfflineCrypto.RandomBytes(16)
            dummy.Hash = VelratoOfflineCrypto.RandomBytes(32)
            VelratoOfflineCrypto.VerifyPassword(If(password, String.Empty), ContextFor(store, 0, device.DeviceKey), dummy)

            result.Status = SilaOfflineSignInStatus.UnknownUser
            Return result

        End If

        Try
            ' The lock is checked before the password. While a lock runs, no verification is done
            ' and no further wrong attempt is counted.
            Dim lock0 As LockState = ReadLock(store, record.UserNo)
            Dim locked0 As Integer = RemainingWait(lock0, nowUtc)
            If locked0 > 0 Then
                ' RemainingWait returns the full wait for a start stamped ahead of now. Without
                ' this rewrite, such a lock would keep its full wait until the clock reached that
                ' stamp.
                If lock0.LockStartUtc > nowUtc Then WriteLock(store, record.UserNo, lock0.WithRestartedAt(nowUtc)) 'a lock stamped in the future restarts now

                result.Status = SilaOfflineSignInStatus.LockedFor
                result.WaitSeconds = locked0
                Return result

            End If
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
            result.Status = SilaOfflineSignInStatus.StoreUnavailable
            result.Reason = "io"
            Return result
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            result.Status = SilaOfflineSignInStatus.StoreUnavailable
            result.Reason = "read"
            Return result

        End Try

        If Not VelratoOfflineCrypto.VerifyPassword(If(password, String.Empty),
                                                ContextFor(store, record.UserNo, device.DeviceKey), record.Verifier) Then
            Try
                ' The count comes from the lock file, so it carries across restarts. It is cleared
                ' only by a successful sign-in, RemoveUser, or a lock file that fails to read.
                Dim failed As Integer = CountWrong(store, record.UserNo) + 1

                If failed < LockAfterWrong Then
                    ' Below the limit, no lock start is written. WaitSeconds stays 0, so
                    ' RemainingWait reads this state as unlocked.
                    WriteLock(store, record.UserNo, New LockState() With {.UserNo = record.UserNo, .WrongCount = failed})
                    result.Status = SilaOfflineSignInStatus.WrongPassword
                    result.AttemptsLeft = LockAfterWrong - failed

                Else
                    'the wait doubles with each further wrong attempt, up to the maximum
                    Dim wait As Integer = CInt(Math.Min(CLng(BaseWaitSeconds) << Math.Min(failed - LockAfterWrong, BaseWaitSeconds), CLng(MaxWaitSeconds)))
                    Dim newLock As LockState = New LockState() With {
                                               .UserNo = record.UserNo,
                                               .WrongCount = failed,
                                               .LockStartUtc = nowUtc,
                                               .WaitSeconds = wait}
                    WriteLock(store, record.UserNo, newLock)
                    result.Status = SilaOfflineSignInStatus.LockedFor
                    result.WaitSeconds = wait

                End If

            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is UnauthorizedAccessException
                ' When the lock file cannot be written, the answer is still a wrong password, with
                ' no attempts shown as left.
                result.Status = SilaOfflineSignInStatus.WrongPassword
                result.AttemptsLeft = 0
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                result.Status = SilaOfflineSignInStatus.WrongPassword
                result.AttemptsLeft = 0
            End Try

            Return result

        End If

        clock = KnownClock(store)

        ' The user's last online sign-in also counts as a known clock. A login file alone is
        ' therefore enough for the clock-back check, even when the clock mark is missing or
        ' unreadable.
        If record.LastOnlineUtc > clock Then clock = record.LastOnlineUtc

        'the clock went back when it stands well before the latest known clock
        If clock <> Nothing AndAlso nowUtc < clock.AddMinutes(-ClockBackGraceMinutes) Then
            ' With a day limit set, a clock that went back refuses the sign-in, because the day
            ' count could no longer be trusted. Without a day limit the sign-in goes through,
            ' carrying the ClockWentBack warning.
            If policy.MaxDays > 0 Then
                result.Status = SilaOfflineSignInStatus.ClockWentBack
            Else
                result.Session = BuildSession(store, device, record, nowUtc, SilaOfflineSessionWarnings.ClockWentBack)
                ClearLock(store, record.UserNo)

                result.Status = SilaOfflineSignInStatus.Success

            End If

        Else
            If policy.MaxDays > 0 Then
                ' Worked numbers: a user last online 7.5 days ago, under a MaxDays of 7, is
                ' refused as Expired and reported with 7 whole days.
                Dim daysMax As Double = (nowUtc - record.LastOnlineUtc).TotalDays

                If daysMax > policy.MaxDays Then
                    result.Status = SilaOfflineSignInStatus.Expired
                    result.DaysSinceLastOnline = CInt(Math.Floor(daysMax))

                    Return result
                End If
            End If
            result.Session = BuildSession(store, device, record, nowUtc, SilaOfflineSessionWarnings.None)
            'a successful sign-in clears the wrong attempts
            ClearLock(store, record.UserNo)

            result.Status = SilaOfflineSignInStatus.Success

        End If

        Return result
    End Function

    ''' <summary>
    ''' The administrator sign-in: the name is fixed and only the credential
    ''' is asked; <paramref name="credentialCheck"/> decides whether it
    ''' matches. Wrong attempts run through the <c>login/0-lock.vrf</c> lock as
    ''' for any other user, and <paramref name="lastConfirmedUtc"/> stands in
    ''' for the last online sign-in in the clock and day checks.
    ''' </summary>
    Public Shared Function TrySignInAdministrator(
                      ByVal store As VelratoOfflineStore,
                      ByVal credential As String,
                      ByVal credentialCheck As Func(Of String, Boolean),
                      ByVal lastConfirmedUtc As Date,
                      ByVal nowUtc As Date,
                      Optional ByVal policy As SilaOfflineSignInPolicy = Nothing) As SilaOfflineSignInResult

        Dim result As New SilaOfflineSignInResult()
        If policy Is Nothing Then policy = New SilaOfflineSignInPolicy()

        nowUtc = TruncateToSecond(nowUtc)
        If store Is Nothing OrElse credentialCheck Is Nothing Then
            result.Status = SilaOfflineSignInStatus.StoreUnavailable
            result.Reason = If(store Is Nothing, "no-store", "no-check")
            Return result

        End If
        If Not store.IsProvisioned Then
            result.Status = SilaOfflineSignInStatus.NotProvisioned
            Return result

        End If

        Dim device As SilaOfflineDeviceInfo = store.Device
        Dim adminNo As Long = 0L

        Try
            Dim lock0 As LockState = ReadLock(store, adminNo)
            Dim locked0 As Integer = RemainingWait(lock0, nowUtc)
            If locked0 > 0 Then
                If lock0.LockStartUtc > nowUtc Then WriteLock(store, adminNo, lock0.WithRestartedAt(nowUtc)) 'a lock stamped in the future restarts now
                result.Status = SilaOfflineSignInStatus.LockedFor
                result.WaitSeconds = locked0
                Return result

            End If
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            result.Status = SilaOfflineSignInStatus.StoreUnavailable
            result.Reason = "read"
            Return result

        End Try

        Dim match As Boolean
        Try
            ' A missing credential is checked as an empty string.
            match = credentialCheck(If(credential, String.Empty))
        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            match = False   'a failing check is no match

        End Try
        If Not match Then
            Try
                Dim failed As Integer = CountWrong(store, adminNo) + 1

                If failed < LockAfterWrong Then
                    WriteLock(store, adminNo, New LockState() With {.UserNo = adminNo, .WrongCount = failed})
                    result.Status = SilaOfflineSignInStatus.WrongPassword
                    result.AttemptsLeft = LockAfterWrong - failed

                Else
                    ' Same doubling as the user path: attempt 5 waits 30 s, attempt 6 waits 60 s,
                    ' and from attempt 10 on every wait is the 900 s maximum.
                    Dim wait As Integer = CInt(Math.Min(CLng(BaseWaitSeconds) << Math.Min(failed - LockAfterWrong, BaseWaitSeconds), CLng(MaxWaitSeconds)))
                    WriteLock(store, adminNo, New LockState() With {
                                         .UserNo = adminNo,
                                         .WrongCount = failed,
                                         .LockStartUtc = nowUtc,
                                         .WaitSeconds = wait})
                    result.Status = SilaOfflineSignInStatus.LockedFor
                    result.WaitSeconds = wait

                End If

            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                result.Status = SilaOfflineSignInStatus.WrongPassword
                result.AttemptsLeft = 0

            End Try

            Return result

        End If

        ' This record is never written; it only carries the fixed name and the confirmation time
        ' into the session.
        Dim admin As New UserRecord() With {.UserNo = adminNo, .UserName = "Administrator", .LastOnlineUtc = lastConfirmedUtc}
        'the latest of the recorded clock and the last confirmation
        Dim clock As Date = KnownClock(store)

        If lastConfirmedUtc > clock Then clock = lastConfirmedUtc
        If clock <> Nothing AndAlso nowUtc < clock.AddMinutes(-ClockBackGraceMinutes) Then
            If policy.MaxDays > 0 Then
                result.Status = SilaOfflineSignInStatus.ClockWentBack

            Else
                result.Session = BuildSession(store, device, admin, nowUtc, SilaOfflineSessionWarnings.ClockWentBack)
                ClearLock(store, adminNo)
                result.Status = SilaOfflineSignInStatus.Success

            End If

        Else
            ' When no confirmation time is known (Nothing), the day limit is not applied to the
            ' administrator.
            If policy.MaxDays > 0 AndAlso lastConfirmedUtc <> Nothing Then
                Dim days As Double = (nowUtc - lastConfirmedUtc).TotalDays

                If days > policy.MaxDays Then
                    result.Status = SilaOfflineSignInStatus.Expired
                    result.DaysSinceLastOnline = CInt(Math.Floor(days))

                    Return result

                End If
            End If

            result.Session = BuildSession(store, device, admin, nowUtc, SilaOfflineSessionWarnings.None)

            ClearLock(store, adminNo)
            result.Status = SilaOfflineSignInStatus.Success

        End If

        Return result
    End Function

    Private Shared Function BuildSession(
                             ByVal store As VelratoOfflineStore,
                             ByVal device As SilaOfflineDeviceInfo,
                             ByVal user As UserRecord,
                             ByVal nowUtc As Date,
                             ByVal warnings As SilaOfflineSessionWarnings) As SilaOfflineSession

        'every sign-in moves the licence seen mark forward
        MarkLicenceSeen(store, nowUtc)

        Dim card As SilaOfflineCompanyCard = TryReadCompanyCard(store)
        ' A missing or unreadable card still gives a session, with only the folder name as company
        ' key.
        If card Is Nothing Then card = New SilaOfflineCompanyCard() With {.CompanyKey = Path.GetFileName(store.Folder)} 'a card with the folder's key only

        Dim session As New SilaOfflineSession()

        session.UserNo = user.UserNo
        session.UserName = user.UserName
        session.Company = card
        session.DeviceCode = device.DeviceCode
        session.SignedInUtc = nowUtc
        session.Warnings = warnings

        Return session
    End Function

    ''' <summary>The canonical JSON text of an object as UTF-8 bytes.</summary>
    Private Shared Function PlainJson(ByVal o As JObject) As Byte()
        Return Encoding.UTF8.GetBytes(VelratoOfflineCanonicalJson.Write(o))
    End Function

    ''' <summary>A user's record or nothing. A file that cannot be read as the
    ''' user's record is moved aside.</summary>
    Private Shared Function TryReadUser(ByVal store As VelratoOfflineStore, ByVal userNo As Long) As UserRecord
        Dim raw() As Byte = store.ReadProtected(UserFileName(userNo))
        If raw Is Nothing Then Return Nothing

        Try
            Dim record As UserRecord = UserRecord.FromJObject(LoadObject(StrictUtf8.GetString(raw)))
            ' A file whose user_no differs from its file name is treated as damaged and moved
            ' aside, like an unreadable one.
            If record IsNot Nothing AndAlso record.UserNo = userNo Then Return record

        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            'moved aside below
        End Try

        MoveAside(store, UserFileName(userNo))
        Return Nothing
    End Function

    ''' <summary>The user of an input: a user number or the user's name. A
    ''' name shared by two users resolves to nobody.</summary>
    Private Shared Function ResolveUser(ByVal store As VelratoOfflineStore, ByVal input As String) As UserRecord
        Dim number As Long
        ' Digit-only input is looked up only as a user number, never as a name. NumberStyles.None
        ' allows no sign, spaces or separators. An input of "0" is not a valid number here and
        ' falls through to the name search.
        If Long.TryParse(input, NumberStyles.None, CultureInfo.InvariantCulture, number) AndAlso number > 0 Then Return TryReadUser(store, number)

        If input.Length = 0 Then Return Nothing      'user unknown

        Dim existing As UserRecord = Nothing
        For Each file As String In ListLoginFiles(store)
            Dim raw() As Byte = store.ReadProtected("login/" & file)
            If raw Is Nothing Then Continue For

            Dim user As UserRecord = Nothing
            Try
                user = UserRecord.FromJObject(LoadObject(StrictUtf8.GetString(raw)))
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                user = Nothing
            End Try

            If user Is Nothing Then
                ' Even a search by name moves aside a login file that fails to read. That file
                ' then stays out of every later listing and sign-in.
                MoveAside(store, "login/" & file)
                Continue For
            End If

            ' Names are compared after trimming, ignoring case with ordinal rules.
            If String.Equals(user.UserName.Trim(), input, StringComparison.OrdinalIgnoreCase) Then
                ' A second match ends the search at once. A shared name resolves to nobody, even
                ' though it belongs to two users.
                If existing IsNot Nothing Then Return Nothing       'the name is not unique
                existing = user
            End If
        Next

        Return existing
    End Function

    Private Shared Function ListLoginFiles(ByVal store As VelratoOfflineStore) As String()
        Dim folder As String = Path.Combine(store.Folder, "login")
        If Not Directory.Exists(folder) Then Return New String() {}

        ' The rule admits only files named by 1 to 19 digits. Lock files ("-lock"), the clock mark
        ' and the licence files never list as users.
        Return Directory.GetFiles(folder, "*.vrf").Select(Function(p) Path.GetFileName(p)).Where(Function(n) UserFileRule.IsMatch(n)).ToArray()
    End Function

    Private Shared Function LockJObject(ByVal userNo As Long, ByVal state As LockState) As JObject
        Dim note As New JObject()
        note("v") = New JValue(1L)
        note("user_no") = New JValue(userNo)
        note("count") = New JValue(CLng(state.WrongCount))
        ' An empty lock_start_utc stands for "no lock running". ParseUtc reads it back as
        ' Date.MinValue, which RemainingWait treats as unlocked.
        note("lock_start_utc") = New JValue(If(state.LockStartUtc = Nothing, String.Empty, FormatUtc(state.LockStartUtc)))
        note("wait_seconds") = New JValue(CLng(state.WaitSeconds))
        Return note
    End Function

    Private Shared Sub WriteLock(ByVal store As VelratoOfflineStore, ByVal userNo As Long, ByVal state As LockState)
        store.WriteProtected(LockFileName(userNo), PlainJson(LockJObject(userNo, state)))
    End Sub

    Private Shared Sub ClearLock(ByVal store As VelratoOfflineStore, ByVal userNo As Long)
        Try
            ' Clearing writes an empty state rather than deleting the file.
            store.WriteProtected(LockFileName(userNo), PlainJson(LockJObject(userNo, New LockState())))

        Catch ex As IOException
            'a lock that cannot be cleared stays

        Catch ex As UnauthorizedAccessException
            'a lock that cannot be cleared stays

        End Try
    End Sub

    ''' <summary>The current lock state; a missing or unreadable lock file is
    ''' an empty state.</summary>
    Private Shared Function ReadLock(ByVal store As VelratoOfflineStore, ByVal userNo As Long) As LockState
        Dim raw0() As Byte = store.ReadProtected(LockFileName(userNo))

        If raw0 Is Nothing Then
            Return New LockState()
        End If

        Try
            Dim note As JObject = LoadObject(StrictUtf8.GetString(raw0))
            If note.Value(Of Long)("v") <> 1L Then Throw New InvalidDataException("lock")

            Dim read As New LockState()
            ' A count beyond the Integer range makes CInt throw, which is handled like any other
            ' damaged lock.
            read.WrongCount = CInt(note.Value(Of Long)("count"))
            read.LockStartUtc = ParseUtc(note.Value(Of String)("lock_start_utc"))
            read.WaitSeconds = CInt(note.Value(Of Long)("wait_seconds"))

            ' The lock must belong to this user, and its count and wait must lie between 0 and
            ' MaxWaitSeconds. Anything else is moved aside and read as an empty state.
            If note.Value(Of Long)("user_no") <> userNo OrElse read.WrongCount < 0 OrElse read.WaitSeconds < 0 OrElse read.WaitSeconds > MaxWaitSeconds Then Throw New InvalidDataException("lock")

            read.UserNo = userNo
            Return read

        Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
            MoveAside(store, LockFileName(userNo))
            Return New LockState()
        End Try
    End Function

    Private Shared Function CountWrong(ByVal store As VelratoOfflineStore, ByVal userNo As Long) As Integer
        Return ReadLock(store, userNo).WrongCount
    End Function

    Private Shared Function RemainingWait(ByVal state As LockState, ByVal nowUtc As Date) As Integer
        ' A state with no wait or no start (Nothing, i.e. Date.MinValue) is unlocked.
        If state.WaitSeconds <= 0 OrElse state.LockStartUtc = Nothing Then Return 0       'unlocked
        If nowUtc < state.LockStartUtc Then Return state.WaitSeconds         'a lock stamped in the future waits in full

        ' Worked numbers: a 120 s wait that started 45 s ago leaves 75 s. Both moments are whole
        ' seconds, so the value is already whole before Ceiling.
        Dim left As Double = state.WaitSeconds - (nowUtc - state.LockStartUtc).TotalSeconds
        If left <= 0 Then Return 0

        Return CInt(Math.Ceiling(left))
    End Function

    ''' <summary>Moves a file that no login decision should read again into
    ''' the <c>corrupt</c> folder under a unique name.</summary>
    Private Shared Sub MoveAside(ByVal store As VelratoOfflineStore, ByVal protectedName As String)
        Try
            Dim filePath As String = Path.Combine(store.Folder, protectedName.Replace("/"c, "\"c))
            If Not File.Exists(filePath) Then Return

            Dim corruptDir As String = Path.Combine(store.Folder, "corrupt")
            Directory.CreateDirectory(corruptDir)
            ' The name gets the time to the millisecond plus 8 characters of a new Guid, so two
            ' files moved aside in the same millisecond still get different names.
            Dim target As String = Path.Combine(corruptDir,
                    Path.GetFileName(filePath) & "." &
                    Date.UtcNow.ToString("yyyyMMddHHmmssfff", CultureInfo.InvariantCulture) &
                    "-" & Guid.NewGuid().ToString("N").Substring(0, 8) & ".bad")

            File.Move(filePath, target)

        Catch ex As IOException
            'the file stays where it is

        Catch ex As UnauthorizedAccessException
            'the file stays where it is

        End Try
    End Sub

    ''' <summary>Sub-second parts are truncated: stored moments are whole seconds.</summary>
    Private Shared Function TruncateToSecond(ByVal value As Date) As Date
        ' Worked example: 12:00:00.750 becomes 12:00:00. The Kind is kept.
        Return value.AddTicks(-(value.Ticks Mod TimeSpan.TicksPerSecond))
    End Function

    Private Shared Function ClipText(ByVal value As String, ByVal maxLength As Integer) As String
        Dim text As String = If(value, String.Empty).Trim()
        ' Trimmed first, then cut: a 250-character value keeps its first 200 characters.
        If text.Length > maxLength Then text = text.Substring(0, maxLength)
        Return text
    End Function

    ''' <summary>Writes a file through a temporary file that then replaces
    ''' it.</summary>
    Private Shared Sub WriteFileAtomic(ByVal filePath As String, ByVal data() As Byte)
        ' The temporary file sits next to the target, so Replace and Move stay on the same volume.
        Dim tempPath As String = filePath & ".tmp"
        Using stream As New FileStream(tempPath, FileMode.Create, FileAccess.Write, FileShare.None, 4096, FileOptions.WriteThrough)
            stream.Write(data, 0, data.Length)

            stream.Flush(flushToDisk:=True)
        End Using

        Try
            If File.Exists(filePath) Then
                ' A Nothing backup name means no backup copy is kept.
                File.Replace(tempPath, filePath, Nothing)

            Else
                File.Move(tempPath, filePath)

            End If

        Catch ex As IOException
            Try
                File.Delete(tempPath)

            Catch ex2 As IOException
                'the temporary file stays

            Catch ex2 As UnauthorizedAccessException
                'the temporary file stays

            End Try

            ' The temporary file is removed only for an IOException. Every failure still reaches
            ' the caller.
            Throw

        End Try
    End Sub

    ''' <summary>
    ''' One user's login file content.
    ''' </summary>
    Private NotInheritable Class UserRecord
        Public UserNo As Long
        Public UserName As String = String.Empty
        Public PermissionsStamp As String = String.Empty
        Public Verifier As VelratoOfflineVerifier
        Public CreatedUtc As Date
        Public LastOnlineUtc As Date

        '''<summary>The user last signed in online on this machine.</summary>
        Public OnlineHere As Boolean = True

        Public Function ToJObject() As JObject
            Dim o As New JObject()
            o("v") = New JValue(1L)
            o("user_no") = New JValue(UserNo)
            o("name") = New JValue(UserName)
            o("permissions_stamp") = New JValue(PermissionsStamp)
            o("verifier") = New JValue(Convert.ToBase64String(Verifier.ToBytes()))
            o("created_utc") = New JValue(FormatUtc(CreatedUtc))
            o("last_online_utc") = New JValue(FormatUtc(LastOnlineUtc))
            o("online_here") = New JValue(OnlineHere)
            Return o
        End Function

        ''' <summary>
        ''' The record of a login file, or nothing on anything unexpected.
        ''' </summary>
        Public Shared Function FromJObject(ByVal o As JObject) As UserRecord
            If o.Value(Of Long)("v") <> 1L Then Return Nothing
            Dim verifier As VelratoOfflineVerifier = Nothing
            Dim verifyRaw() As Byte = Nothing
            Dim verifyString As String = o.Value(Of String)("verifier")
            ' An empty verifier makes the whole record unreadable.
            If verifyString Is Nothing OrElse verifyString.Length = 0 Then Return Nothing

            Try
                verifyRaw = Convert.FromBase64String(verifyString)
            Catch ex As FormatException
                Return Nothing
            End Try

            If Not VelratoOfflineVerifier.TryParse(verifyRaw, verifier) Then Return Nothing

            Dim record As New UserRecord()
            record.UserNo = o.Value(Of Long)("user_no")
            record.UserName = o.Value(Of String)("name")
            record.PermissionsStamp = If(o.Value(Of String)("permissions_stamp"), String.Empty)
            record.Verifier = verifier
            record.CreatedUtc = ParseUtc(o.Value(Of String)("created_utc"))
            record.LastOnlineUtc = ParseUtc(o.Value(Of String)("last_online_utc"))
            Dim onlineHere As JValue = TryCast(o("online_here"), JValue)
            ' A missing or non-boolean online_here keeps the class default of True.
            If onlineHere IsNot Nothing AndAlso onlineHere.Type = JTokenType.Boolean Then record.OnlineHere = CBool(onlineHere.Value)

            ' A missing or unparsable last_online_utc reads as Nothing and rejects the record.
            ' CreatedUtc is not required.
            If record.UserNo <= 0 OrElse record.UserName Is Nothing OrElse record.LastOnlineUtc = Nothing Then Return Nothing

            Return record
        End Function
    End Class

    ''' <summary>A user's lock state: the wrong attempts, since when the lock
    ''' runs and for how long.</summary>
    Private NotInheritable Class LockState
        Public UserNo As Long
        Public WrongCount As Integer
        Public LockStartUtc As Date
        Public WaitSeconds As Integer

        ''' <summary>
        ''' Only the start moves. The count and the wait stay as they were.
        ''' </summary>
        Public Function WithRestartedAt(ByVal utc As Date) As LockState
            Return New LockState() With {
                .UserNo = UserNo,
                .WrongCount = WrongCount,
                .LockStartUtc = utc,
                .WaitSeconds = WaitSeconds}

        End Function
    End Class
End Class
