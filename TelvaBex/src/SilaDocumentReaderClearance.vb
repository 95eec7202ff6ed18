Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' The classification level up to which one user may read documents, for reads that run on that
''' user's behalf (assistant tools) rather than in the signed-in form session.
''' </summary>
Friend NotInheritable Class SilaDocumentReaderClearance

    Private Const EnabledSql As String = "IF COL_LENGTH(N'dbo.TblProgSetting',N'DocumentClassificationEnabled') IS NULL SELECT 0 ELSE EXEC sys.sp_executesql N'SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0 AND DocumentClassificationEnabled=1) THEN 1 ELSE 0 END'"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' -1 when classification is off for the company (no limit); otherwise the user's clearance
    ''' (0 normal, 1 confidential, 2 top secret). A user whose permissions cannot be read gets 0.
    ''' </summary>
    Friend Shared Function RestrictedLevel(connectionString As String, userNo As Long) As Integer
        Using cn As New SqlConnection(connectionString), cmd As New SqlCommand(EnabledSql, cn)
            cn.Open()
            If Convert.ToInt32(cmd.ExecuteScalar(), CultureInfo.InvariantCulture) <> 1 Then Return -1
        End Using
        Dim legacy = SilaPermissionDiagnostics.LoadLegacyRow(userNo, connectionString)
        Dim snapshot = SilaPermissionEvaluator.SnapshotForSource(userNo, connectionString, SilaPermissionEvaluator.GenerationForReader(connectionString, userNo))
        If snapshot Is Nothing OrElse snapshot.LoadFailed OrElse snapshot.UserNo <> userNo Then Return CInt(SilaDocumentClassificationLevel.Normal)
        Dim subject = SilaPermissionSubject.ForUser(userNo, legacy, snapshot)
        Return CInt(SilaDocumentClassification.Clearance(Function(key) SilaPermissionEvaluator.EvaluateFor(subject, key, False).ExecuteAllowed))
    End Function

    ''' <summary>
    ''' The level of the reader behind the current chat (see RestrictedLevel); with no chat in this
    ''' flow, the level of the user signed in to the program.
    ''' </summary>
    Friend Shared Function CurrentTelegramLevel(connectionString As String) As Integer
        Dim session As SilaTelegramAuthSession = Nothing
        If SilaPermissionService.TryGetCurrentSession(session) Then Return RestrictedLevel(connectionString, session.UserNo)
        Return RestrictedLevel(connectionString, CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.User)))
    End Function

    ''' <summary>" AND alias.DocumentClassification&lt;=level", or "" when there is no limit.</summary>
    Friend Shared Function ListCondition(connectionString As String, userNo As Long, headerAlias As String) As String
        Dim level = RestrictedLevel(connectionString, userNo)
        If level < 0 Then Return ""
        Return " AND ISNULL(" & headerAlias & ".DocumentClassification,0)<=" & level.ToString(CultureInfo.InvariantCulture)
    End Function
End Class
