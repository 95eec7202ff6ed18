''' <summary>
''' The identity guard of a branch device. A branch copy carries a random seed
''' mark in its store; the guard compares it with the company's mark and
''' answers whether the copy belongs to this company. Only a certain mismatch
''' gives <c>other_company</c>; when a store cannot be reached the answer is
''' <c>Unknown</c>, so a short network dropout locks nobody out.
''' </summary>
Public NotInheritable Class SilaBranchBinding

    ''' <summary>The line shown when the branch copy belongs to another
    ''' company.</summary>
    Public Const BlockedLine As String =
        "نسخة الفرع على هذا الجهاز لا تخص هذه الشركة، فلن نفتحها. انتظر عودة الاتصال ثم أعد «تجهيز العمل دون اتصال»."

    ''' <summary>The line shown when documents were not sent because the copy
    ''' does not belong to the connected company.</summary>
    Public Const UploadBlockedLine As String =
        "مستندات هذا الفرع لم تُرسل لأن النسخة لا تخص الشركة المتصلة."

    Public Const OtherCompanyStatus As String = "other_company"

    ''' <summary>Reads the first seed mark; a missing table gives no row.</summary>
    Public Const ReadMarkSql As String =
        "IF OBJECT_ID(N'dbo.TblSilaBranchSeedLog',N'U') IS NOT NULL SELECT TOP(1) SeedId FROM dbo.TblSilaBranchSeedLog ORDER BY RequestedUtc, SeedId"

    ''' <summary>
    ''' Gate guards every read and write of Cache.
    ''' </summary>
    Private Shared ReadOnly Gate As New Object()
    ''' <summary>
    ''' Keys are trimmed database names compared case-insensitively, so "Sila" and " sila " share an
    ''' entry. A stored Nothing means the company was read and has no mark. A missing key means the
    ''' company has not been read.
    ''' </summary>
    Private Shared ReadOnly Cache As New Dictionary(Of String, Guid?)(
        StringComparer.OrdinalIgnoreCase)

    Private Sub New()
    End Sub

    ''' <summary>Reads the mark over an open connection. True when the store
    ''' could be read (with or without a mark); False when the read failed or
    ''' the value is not a GUID.</summary>
    Public Shared Function TryReadMark(
        connection As SqlClient.SqlConnection,
        ByRef mark As Guid?) As Boolean

        ' Cleared first, so every False return leaves mark as Nothing.
        mark = Nothing
        If connection Is Nothing Then Return False

        Try
            Using Read As New SqlClient.SqlCommand(ReadMarkSql, connection) With
                {.CommandTimeout = 15}

                Dim Value As Object = Read.ExecuteScalar()
                ' Nothing comes back when the table is missing (the IF skips the SELECT) or empty;
                ' DBNull comes back for a null SeedId.
                If Value Is Nothing OrElse IsDBNull(Value) Then
                    'No mark yet: a readable, unmarked store.
                    Return True
                End If

                Dim Parsed As Guid
                ' SeedId may arrive as a Guid or as text.
                If TypeOf Value Is Guid Then
                    Parsed = CType(Value, Guid)
                ElseIf Not Guid.TryParse(
                    Convert.ToString(Value,
                    System.Globalization.CultureInfo.InvariantCulture), Parsed) Then
                    'An unrecognized value cannot answer the question.
                    Return False
                End If

                ' Guid.Empty counts as no mark, the same convention the profile uses.
                If Parsed <> Guid.Empty Then mark = Parsed
                Return True
            End Using

        Catch Ex As Exception When Not TypeOf Ex Is OutOfMemoryException
            Trace.WriteLine("SILA_BRANCH_BINDING_READ_FAILED " & Ex.GetType().Name)
            Return False
        End Try
    End Function

    ''' <summary>The mark read over a connection, if there is any.</summary>
    Public Shared Function ReadMark(
        connection As SqlClient.SqlConnection) As Guid?

        Dim Mark As Guid?
        ' The success flag is dropped, so a failed read and an unmarked store both give Nothing.
        ' Use TryReadMark when the difference matters.
        TryReadMark(connection, Mark)
        Return Mark
    End Function

    ''' <summary>The pure decision. <c>Same</c>: the marks match. <c>Other</c>:
    ''' the company has a different mark, or is known to have none.
    ''' <c>Unknown</c>: the copy has no mark, or the company side is not
    ''' known.</summary>
    Public Shared Function Check(
        copyMark As Guid?,
        companyMark As Guid?,
        companyKnown As Boolean) As Verdict

        ' An unmarked copy is never judged Other, even against a marked company.
        If Not copyMark.HasValue Then Return Verdict.Unknown
        If companyMark.HasValue Then
            Return If(companyMark.Value = copyMark.Value,
                Verdict.Same, Verdict.Other)
        ElseIf companyKnown Then
            ' Example: copy marked A and the company read with no mark gives Other. Copy A against
            ' an unread company with no mark gives Unknown.
            Return Verdict.Other
        Else
            Return Verdict.Unknown
        End If
    End Function

    ''' <summary>Reads the copy mark and the company mark and judges them. The
    ''' company mark comes from a fresh read (then remembered), else from the
    ''' cache, else the saved mark is used with the company side unknown.</summary>
    Public Shared Function Judge(
        stage As String,
        companyDatabase As String,
        copyConnectionString As String,
        companyConnectionString As String,
        savedMark As Guid?) As Judgement

        ' A new Judgement starts as Unknown with CopyReadable False.
        Dim Result As New Judgement()
        Dim CopyServer As String = String.Empty
        Dim CopyDatabase As String = String.Empty

        'Branch copy side: read-only.
        Try
            If Not String.IsNullOrWhiteSpace(copyConnectionString) Then
                Dim Builder As New SqlClient.SqlConnectionStringBuilder(
                    copyConnectionString)
                ' These are captured before opening, so the log names the copy even when the open
                ' fails.
                CopyServer = Builder.DataSource
                CopyDatabase = Builder.InitialCatalog
                'At most 8 seconds to open.
                Builder.ConnectTimeout = Math.Min(Math.Max(1, Builder.ConnectTimeout), 8)
                Builder.Pooling = False

                Using Link As New SqlClient.SqlConnection(Builder.ConnectionString)
                    Link.Open()
                    Dim Mark As Guid?
                    Result.CopyReadable = TryReadMark(Link, Mark)
                    Result.CopyMark = Mark
                End Using
            End If
        Catch Ex As Exception When Not TypeOf Ex Is OutOfMemoryException
            Result.CopyReadable = False
            Trace.WriteLine("SILA_BRANCH_BINDING_COPY_OPEN_FAILED " & Ex.GetType().Name)
        End Try

        'Copy store not readable: no verdict.
        If Not Result.CopyReadable Then
            ' With an unreadable copy, the company side is not tried and the cache is left as it
            ' was.
            Result.Verdict = Verdict.Unknown
            Log(stage, companyDatabase, CopyDatabase, CopyServer, Result)
            Return Result
        End If

        'Company side: a fresh read when a connection string is given.
        Dim CompanyOpen As Boolean = False
        Dim CompanyFresh As Guid? = Nothing
        ' A blank company string skips the fresh read; Guard always passes one.
        If Not String.IsNullOrWhiteSpace(companyConnectionString) Then
            Try
                Dim Builder As New SqlClient.SqlConnectionStringBuilder(
                    companyConnectionString)
                Builder.ConnectTimeout = Math.Min(Math.Max(1, Builder.ConnectTimeout), 8)
                Builder.Pooling = False

                Using CompanyLink As New SqlClient.SqlConnection(Builder.ConnectionString)
                    CompanyLink.Open()
                    ' This is True only when the mark read succeeded, not merely when the
                    ' connection opened.
                    CompanyOpen = TryReadMark(CompanyLink, CompanyFresh)
                End Using
            Catch Ex As Exception When Not TypeOf Ex Is OutOfMemoryException
                CompanyOpen = False
                Trace.WriteLine("SILA_BRANCH_BINDING_COMPANY_OPEN_FAILED " & Ex.GetType().Name)
            End Try
        End If

        'Company mark: fresh (and remembered) → cache → saved mark.
        Dim CompanyKnown As Boolean
        Dim CompanyMark As Guid? = Nothing
        If CompanyOpen Then
            ' A fresh read overwrites the cache, including recording that there is no mark.
            RememberCompany(companyDatabase, CompanyFresh)
            CompanyKnown = True
            CompanyMark = CompanyFresh
        ElseIf TryGetCompany(companyDatabase, CompanyMark) Then
            CompanyKnown = True
        Else
            ' A saved mark that differs from the copy mark still gives Other, even though the
            ' company was not reached. Only a missing saved mark leaves the verdict Unknown.
            CompanyMark = savedMark
        End If

        Result.CompanyKnown = CompanyKnown
        Result.CompanyMark = CompanyMark
        Result.Verdict = Check(Result.CopyMark, CompanyMark, CompanyKnown)

        Log(stage, companyDatabase, CopyDatabase, CopyServer, Result)
        Return Result
    End Function

    Private Shared Sub Log(
        stage As String,
        companyDatabase As String,
        copyDatabase As String,
        copyServer As String,
        result As Judgement)

        'The mark values are never logged, only whether they are present.
        Trace.WriteLine(
            "SILA_BRANCH_BINDING stage=" & stage &
            " company=" & companyDatabase &
            " copy=" & copyDatabase &
            " server=" & copyServer &
            " copyMark=" & If(result.CopyMark.HasValue, "yes", "none") &
            " companyKnown=" & result.CompanyKnown.ToString() &
            " companyMark=" & If(result.CompanyMark.HasValue, "yes", "none") &
            " verdict=" & result.Verdict.ToString())
    End Sub

#Region "The company mark cache"

    ''' <summary>Remembers which mark (or none) this company's store
    ''' carries.</summary>
    Public Shared Sub RememberCompany(companyDatabase As String, mark As Guid?)
        ' Blank names are never cached.
        If String.IsNullOrWhiteSpace(companyDatabase) Then Return
        SyncLock Gate
            Cache(companyDatabase.Trim()) = mark
        End SyncLock
    End Sub

    ''' <summary>The remembered company mark; False when the company has not
    ''' been read yet.</summary>
    Public Shared Function TryGetCompany(
        companyDatabase As String,
        ByRef mark As Guid?) As Boolean

        mark = Nothing
        If String.IsNullOrWhiteSpace(companyDatabase) Then Return False
        SyncLock Gate
            Return Cache.TryGetValue(companyDatabase.Trim(), mark)
        End SyncLock
    End Function

    ''' <summary>Whether the company's mark has been read.</summary>
    Public Shared Function IsCompanyKnown(companyDatabase As String) As Boolean
        Dim Mark As Guid?
        Return TryGetCompany(companyDatabase, Mark)
    End Function

    ''' <summary>
    ''' After clearing, Judge falls back to the saved mark until a company is read again.
    ''' </summary>
    Friend Shared Sub ResetCache()
        SyncLock Gate
            Cache.Clear()
        End SyncLock
    End Sub

#End Region

#Region "Opening guard"

    ''' <summary>The verdict for opening a branch profile; only
    ''' <c>Other</c> blocks.</summary>
    Public Shared Function GuardOpen(
        stage As String,
        profile As SilaBranchLocalProfile) As Verdict

        Return Guard(stage, profile).Verdict
    End Function

    ''' <summary>
    ''' Judges the profile's copy against the cached or saved company mark only; no company
    ''' connection is opened. A null profile gives an Unknown judgement.
    ''' </summary>
    Public Shared Function Guard(
        stage As String,
        profile As SilaBranchLocalProfile) As Judgement

        If profile Is Nothing Then Return New Judgement()

        ' Guid.Empty in the profile means no saved mark.
        Dim SavedMark As Guid? = If(profile.CompanyMark = Guid.Empty,
            CType(Nothing, Guid?), CType(profile.CompanyMark, Guid?))

        ' The 8 s passed here matches the clamp applied in Judge.
        Dim Result As Judgement = Judge(stage, profile.CompanyDatabase,
            profile.ConnectionString(8), String.Empty, SavedMark)

        'The copy mark is noted in the profile when none was saved yet, or
        'when it matched.
        If Result.Verdict <> Verdict.Other _
            AndAlso Result.CopyMark.HasValue _
            AndAlso (Not SavedMark.HasValue _
                OrElse Result.Verdict = Verdict.Same) Then

            ' A mismatch never reaches this line, so a saved mark is never replaced by a different
            ' one here.
            VelratoBranchProfileStore.NoteMark(profile.CompanyDatabase,
                Result.CopyMark)
        End If

        Return Result
    End Function

    ''' <summary>Reads the company's mark over a company connection and
    ''' remembers it. False when the company could not be read.</summary>
    Public Shared Function CacheCompany(
        companyDatabase As String,
        companyConnectionString As String) As Boolean

        ' With blank input the cache is left as it was.
        If String.IsNullOrWhiteSpace(companyDatabase) _
            OrElse String.IsNullOrWhiteSpace(companyConnectionString) Then Return False
        Try
            Dim Builder As New SqlClient.SqlConnectionStringBuilder(
                companyConnectionString)
            Builder.ConnectTimeout = Math.Min(Math.Max(1, Builder.ConnectTimeout), 8)
            Builder.Pooling = False

            Using CompanyLink As New SqlClient.SqlConnection(Builder.ConnectionString)
                CompanyLink.Open()
                Dim Mark As Guid?
                ' A failed read leaves any earlier cached value in place.
                If Not TryReadMark(CompanyLink, Mark) Then Return False
                RememberCompany(companyDatabase, Mark)
                Return True
            End Using
        Catch Ex As Exception When Not TypeOf Ex Is OutOfMemoryException
            Trace.WriteLine("SILA_BRANCH_BINDING_COMPANY_OPEN_FAILED " & Ex.GetType().Name)
            Return False
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Only Other blocks opening or sending.
    ''' </summary>
    Public Enum Verdict
        Same
        Other
        Unknown
    End Enum

    ''' <summary>The verdict with the marks it rests on.
    ''' <see cref="CopyReadable"/> tells whether the copy store could be
    ''' read at all.</summary>
    Public NotInheritable Class Judgement
        Public Property Verdict As Verdict = Verdict.Unknown
        Public Property CopyMark As Guid?
        Public Property CompanyMark As Guid?
        Public Property CompanyKnown As Boolean
        Public Property CopyReadable As Boolean
    End Class

End Class
