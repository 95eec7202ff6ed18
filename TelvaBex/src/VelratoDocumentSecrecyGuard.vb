' Works out which document-secrecy permission keys a group or user edit would take away, so the
' caller can warn before clearance is lowered. RoleHeldKeys reads what a group holds now.
' RoleWithheldKeys compares that with the keys on screen and the proposed grants.
' UserNewlyDeniedKeys compares loaded and proposed per-user effects. Notice builds the message
' text. All members are Shared, and the private constructor blocks instances.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' المعاينة والمانع الهيكلي لمساري خفض مستوى سرية المستندات
''' (TblSecurityPermission). تنتمي إلى خط إزالة الظل: كل استعلام يقرأ
''' جدول الصلاحيات أولاً، ولا يرجع إلى الظل القديم (TblSecurity) إلا عند غياب الصف.
''' </summary>
Friend NotInheritable Class VelratoDocumentSecrecyGuard

    Friend Const NoticeTitle As String = "سرية المستندات"
    Friend Const KeptSentence As String = "لم يُسحب حق الاطلاع على المستندات السرية."
    ''' <summary>
    ''' The order of this array sets the order of every returned list.
    ''' </summary>
    Friend Shared ReadOnly Keys As String() = New String() {"documents.confidential.access", "documents.topsecret.access"}

    Private Sub New()
    End Sub

    Friend Shared Function Notice(reason As String) As String
        Return reason & " " & KeptSentence
    End Function

    ''' <summary>
    ''' Any key other than the top-secret one, compared case-insensitively, maps to the confidential
    ''' column, unknown keys included.
    ''' </summary>
    Friend Shared Function LegacyColumn(permissionKey As String) As String
        If String.Equals(permissionKey, "documents.topsecret.access", StringComparison.OrdinalIgnoreCase) Then
            Return "BarTopSecretDocuments"
        End If
        Return "BarConfidentialDocuments"
    End Function

    Friend Shared Function RoleHeldKeys(connectionString As String, groupNoValue As Long) As HashSet(Of String)
        Dim held As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' A group number of zero or less gives an empty set without opening a connection.
        If groupNoValue <= 0L Then
            Return held
        End If
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            For Each key As String In Keys
                ' A permission row always wins, so a row with IsAllowed=0 yields 0 even if the old
                ' column is set. Only when no row exists, and the column exists, is the old column
                ' read: any row for the group with a nonzero value counts, and NULL counts as 0.
                ' Otherwise @h stays 0.
                Dim sql As String = "DECLARE @h int=0; IF EXISTS(SELECT 1 FROM dbo.TblSecurityPermission WHERE GroupNo=@g AND PermissionKey=@k) SELECT @h=CASE WHEN EXISTS(SELECT 1 FROM dbo.TblSecurityPermission WHERE GroupNo=@g AND PermissionKey=@k AND IsAllowed=1) THEN 1 ELSE 0 END; ELSE IF COL_LENGTH(N'dbo.TblSecurity',N'" & LegacyColumn(key) & "') IS NOT NULL EXEC sys.sp_executesql N'SELECT @h=CASE WHEN EXISTS(SELECT 1 FROM dbo.TblSecurity WHERE GroupNo=@g AND ISNULL(CONVERT(decimal(19,4)," & LegacyColumn(key) & "),0)<>0) THEN 1 ELSE 0 END',N'@g bigint,@h int OUTPUT',@g=@g,@h=@h OUTPUT; SELECT @h;"
                Using command As New SqlCommand(sql, connection)
                    command.Parameters.Add("@g", SqlDbType.BigInt).Value = groupNoValue
                    command.Parameters.Add("@k", SqlDbType.NVarChar, 180).Value = key
                    If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1 Then
                        held.Add(key)
                    End If
                End Using
            Next
        End Using
        Return held
    End Function

    Friend Shared Function RoleWithheldKeys(connectionString As String, groupNoValue As Long, isNewRole As Boolean, displayedKeys As ISet(Of String), proposedGranted As ISet(Of String)) As List(Of String)
        Dim withheld As New List(Of String)()
        Try
            ' A new role is treated as holding every key. For example, with both keys displayed
            ' and only confidential proposed, top-secret is withheld.
            Dim held As HashSet(Of String) = If(isNewRole, New HashSet(Of String)(Keys, StringComparer.OrdinalIgnoreCase), RoleHeldKeys(connectionString, groupNoValue))
            For Each key As String In Keys
                If displayedKeys.Contains(key) AndAlso held.Contains(key) AndAlso Not proposedGranted.Contains(key) Then
                    withheld.Add(key)
                End If
            Next
        Catch ex As Exception
            ' Any failure, including in RoleHeldKeys, is swallowed before the loop runs, so an
            ' empty list comes back.
            Trace.WriteLine("Secrecy clearance read failed: " & ex.Message)
        End Try
        Return withheld
    End Function

    Friend Shared Function UserNewlyDeniedKeys(loadedEffects As IDictionary(Of String, SilaPermissionEffect), proposedEffects As IDictionary(Of String, SilaPermissionEffect)) As List(Of String)
        Dim denied As New List(Of String)()
        For Each key As String In Keys
            Dim proposed As SilaPermissionEffect = SilaPermissionEffect.Inherit
            Dim loaded As SilaPermissionEffect = SilaPermissionEffect.Inherit
            proposedEffects.TryGetValue(key, proposed)
            loadedEffects.TryGetValue(key, loaded)
            ' A key missing from either dictionary counts as Inherit. Only a change into Deny is
            ' reported: loaded Allow to proposed Deny is reported, but Deny to Deny is not.
            If proposed = SilaPermissionEffect.Deny AndAlso loaded <> SilaPermissionEffect.Deny Then
                denied.Add(key)
            End If
        Next
        Return denied
    End Function

End Class
