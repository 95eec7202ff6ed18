' Builds the company header used on printouts from the TblInfo row, optionally overlaid with a
' sub-branch's name, address, phone and logo from TblBranch. ReadInfo and ApplyBranch read through
' ReadHeaderTable, which decides per cache key whether the loader's cached table must be
' invalidated first. It invalidates on a 60-second age limit and, for TblInfo, also on a content
' fingerprint. ReadInfoCaptured skips that cache and queries the given connection source directly.
' Both paths hand the table to ApplyBranchCore, which edits row 0 in place, and InfoValue and
' LogoFile read single columns through ReadInfo.
Imports System.Globalization
Imports System.IO

Public NotInheritable Class VelratoBranchInfoProvider

    ' Banner + logo are re-read on every invoice print. Cache both reads; the TblInfo entry is
    ' invalidated when its checksum changes, and every entry expires after HeaderCacheSeconds.
    Private Const HeaderCacheSeconds As Integer = 60
    Private Shared ReadOnly HeaderCacheGate As New Object()
    ''' <summary>
    ''' Time each cache key was last marked for reload; an entry at least HeaderCacheSeconds old
    ''' counts as expired.
    ''' </summary>
    Private Shared ReadOnly HeaderCacheLoadedUtc As New Dictionary(Of String, Date)(StringComparer.Ordinal)
    ''' <summary>
    ''' Last fingerprint seen per cache key; only keys read with a fingerprint query get an entry.
    ''' </summary>
    Private Shared ReadOnly HeaderCacheFingerprint As New Dictionary(Of String, String)(StringComparer.Ordinal)

    ''' <summary>
    ''' Only shared members are used, so instances are not created.
    ''' </summary>
    Private Sub New()
    End Sub

    Private Shared Function ReadHeaderTable(cacheKey As String, sql As String,
                                            Optional fingerprintSql As String = Nothing) As DataTable
        Dim fingerprint As String = Nothing
        If fingerprintSql IsNot Nothing Then
            Try
                fingerprint = Convert.ToString(VelratoReadOnlyDataLoader.ExecuteScalar(fingerprintSql, 30),
                    CultureInfo.InvariantCulture)
            Catch
                ' A failed fingerprint query yields a fresh random value, which never matches the
                ' stored one, so the table is reloaded on that call.
                fingerprint = Guid.NewGuid().ToString("N")
            End Try
        End If

        Dim expired As Boolean
        Dim loadedUtc As DateTime
        Dim cachedFingerprint As String = Nothing
        SyncLock HeaderCacheGate
            ' Example: a key loaded 59 seconds ago is still fresh, while one loaded 60 seconds ago
            ' or never loaded is expired.
            expired = Not HeaderCacheLoadedUtc.TryGetValue(cacheKey, loadedUtc) OrElse
                      (DateTime.UtcNow - loadedUtc).TotalSeconds >= HeaderCacheSeconds
            If fingerprint IsNot Nothing Then
                ' A missing or different fingerprint forces a reload even inside the 60-second
                ' window.
                If Not HeaderCacheFingerprint.TryGetValue(cacheKey, cachedFingerprint) OrElse
                   Not String.Equals(cachedFingerprint, fingerprint, StringComparison.Ordinal) Then
                    expired = True
                End If
            End If
            If expired Then
                ' The new time and fingerprint are stored under the lock, before the loader is
                ' invalidated, so a later caller sees this key as fresh.
                HeaderCacheLoadedUtc(cacheKey) = DateTime.UtcNow
                If fingerprint IsNot Nothing Then
                    HeaderCacheFingerprint(cacheKey) = fingerprint
                End If
            End If
        End SyncLock
        ' Invalidation runs outside the lock, so the following GetCachedDataTable call must reload
        ' for this key.
        If expired Then VelratoReadOnlyDataLoader.InvalidateCachedKey(cacheKey)

        Return VelratoReadOnlyDataLoader.GetCachedDataTable(cacheKey, sql, 30)
    End Function

    ''' <summary>Single-row TblInfo company header (cached).</summary>
    Public Shared Function ReadInfo(branchId As Object) As DataTable
        Dim info = ReadHeaderTable("TblInfo", "SELECT * FROM TblInfo",
                                   "SELECT CONVERT(nvarchar(30),COUNT_BIG(*))+N'|'+CONVERT(nvarchar(30),ISNULL(CHECKSUM_AGG(BINARY_CHECKSUM(*)),0)) FROM TblInfo")
        ApplyBranch(info, branchId)
        Return info
    End Function

    ''' <summary>Applies sub-branch header override from TblBranch onto an already-fetched TblInfo row.</summary>
    Public Shared Sub ApplyBranch(info As DataTable, branchId As Object)
        ApplyBranchCore(info, branchId,
            Function(sql) ReadHeaderTable("TblBranch|" & sql, sql))
    End Sub

    ''' <summary>
    ''' Variant for the full-page reports. Both reads come uncached from the captured company
    ''' connection.
    ''' </summary>
    Friend Shared Function ReadInfoCaptured(branchId As Object, capturedSource As String) As DataTable
        If String.IsNullOrWhiteSpace(capturedSource) Then
            Throw New ArgumentException("Captured company source required.", NameOf(capturedSource))
        End If
        Dim info = VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection("SELECT * FROM TblInfo", 30, capturedSource, Nothing)
        ApplyBranchCore(info, branchId,
            Function(sql) VelratoReadOnlyDataLoader.ExecuteDataTableWithConnection(sql, 30, capturedSource, Nothing))
        Return info
    End Function

    Private Shared Sub ApplyBranchCore(info As DataTable, branchId As Object,
                                      readTable As Func(Of String, DataTable))
        ' Non-positive IDs and an empty header table leave the header unchanged.
        Dim bid As Long = SilaDimensionTags.ToId(branchId)
        If bid <= 0 OrElse info Is Nothing OrElse info.Rows.Count = 0 Then Return
        Dim bt As DataTable
        Try
            ' bid is a positive Long written with the invariant culture, so only digits are
            ' appended to the query.
            bt = readTable("SELECT TOP(1) ISNULL(BranchName,N'') BranchName,ISNULL(BranchAddress,N'') BranchAddress," &
                "ISNULL(BranchPhone,N'') BranchPhone,ISNULL(BranchLogoPath,N'') BranchLogoPath,ISNULL(IsMainBranch,0) IsMainBranch " &
                "FROM dbo.TblBranch WHERE BranchID=" & bid.ToString(CultureInfo.InvariantCulture))
        Catch
            ' A failed branch read keeps the plain company header rather than failing the print.
            Return
        End Try
        If bt Is Nothing OrElse bt.Rows.Count = 0 OrElse
           Convert.ToInt32(bt.Rows(0)("IsMainBranch"), CultureInfo.InvariantCulture) <> 0 Then Return
        Dim r = info.Rows(0)
        Dim bn As String = Convert.ToString(bt.Rows(0)("BranchName"), CultureInfo.InvariantCulture).Trim()
        Dim ba As String = Convert.ToString(bt.Rows(0)("BranchAddress"), CultureInfo.InvariantCulture).Trim()
        Dim bp As String = Convert.ToString(bt.Rows(0)("BranchPhone"), CultureInfo.InvariantCulture).Trim()
        Dim bl As String = Convert.ToString(bt.Rows(0)("BranchLogoPath"), CultureInfo.InvariantCulture).Trim()
        If bn.Length > 0 AndAlso info.Columns.Contains("SubTitel") Then
            Dim st As String = Convert.ToString(r("SubTitel"), CultureInfo.InvariantCulture).Trim()
            ' Example: SubTitel "Acme" and BranchName "North" give "Acme - North"; an empty
            ' SubTitel gives just "North".
            r("SubTitel") = If(st.Length = 0, bn, st & " - " & bn)
        End If
        If ba.Length > 0 OrElse bp.Length > 0 Then
            If info.Columns.Contains("Adress") Then
                ' The branch address replaces the company address when present, otherwise the
                ' company address is kept, and a phone label plus the branch phone is appended
                ' when a phone is set.
                r("Adress") = If(ba.Length > 0, ba, Convert.ToString(r("Adress"), CultureInfo.InvariantCulture)) &
                              If(bp.Length > 0, "   هاتف: " & bp, "")
            End If
        End If
        ' The logo is overridden only when the file exists in the rsc folder under the application
        ' startup path.
        If bl.Length > 0 AndAlso info.Columns.Contains("ImagePath") AndAlso
           System.IO.File.Exists(System.IO.Path.Combine(Application.StartupPath, "rsc", bl)) Then
            r("ImagePath") = bl
        End If
    End Sub

    ''' <summary>Convenience reader for a single header column (returns "" when not set).</summary>
    Public Shared Function InfoValue(branchId As Object, column As String) As String
        ' Each call runs ReadInfo, so the cache checks and branch overlay apply here too.
        Dim info = ReadInfo(branchId)
        If info Is Nothing OrElse info.Rows.Count = 0 OrElse Not info.Columns.Contains(column) Then Return ""
        Return Convert.ToString(info.Rows(0)(column), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>TblInfo logo filename (ImagePath), or "".</summary>
    Public Shared Function LogoFile(branchId As Object) As String
        Dim info = ReadInfo(branchId)
        If info Is Nothing OrElse info.Rows.Count = 0 OrElse Not info.Columns.Contains("ImagePath") Then Return ""
        Return Convert.ToString(info.Rows(0)("ImagePath"), CultureInfo.InvariantCulture)
    End Function

End Class
