' Stores per-group collapsed or expanded flags for four home-page sections in a SQL Server table,
' and works even when that table does not exist. Every loaded row passes through AddState, so the
' sync and async loaders return the same case-insensitive dictionary keyed by lowercase section
' name. They return Nothing when the table is missing. Writes use an update-then-insert statement
' filled by AddSaveParameters. The session methods reject work for a session that is no longer
' current.
Imports System.Data.SqlClient

Public NotInheritable Class SilaWorkspaceGroupHomeSectionService
    Public Const ApplicationsSection As String = "apps"
    Public Const GroupShortcutsSection As String = "groupshortcuts"
    Public Const ShortcutsSection As String = "shortcuts"
    Public Const QuickCommandsSection As String = "quick"
    ''' <summary>
    ''' When the table is missing, the IF skips the SELECT and no result set comes back, which the
    ''' loaders detect as a field count of zero.
    ''' </summary>
    Private Const LoadSql As String = "IF OBJECT_ID(N'dbo.TblWorkspaceGroupHomeSection',N'U') IS NOT NULL SELECT SectionKey,Collapsed FROM dbo.TblWorkspaceGroupHomeSection WHERE GroupNo=@group AND Del=0"
    ''' <summary>
    ''' The UPDATE also sets Del back to 0, so a soft-deleted row is revived, and the INSERT runs
    ''' only when no row matched. The final SELECT returns 1 if the table exists and 0 otherwise.
    ''' </summary>
    Private Const SaveSql As String = "IF OBJECT_ID(N'dbo.TblWorkspaceGroupHomeSection',N'U') IS NOT NULL BEGIN UPDATE dbo.TblWorkspaceGroupHomeSection SET Collapsed=@collapsed,Del=0,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE GroupNo=@group AND SectionKey=@key; IF @@ROWCOUNT=0 INSERT dbo.TblWorkspaceGroupHomeSection(GroupNo,SectionKey,Collapsed,SaveUser,SaveDate,SaveTime,Del) VALUES(@group,@key,@collapsed,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0); SELECT 1; END ELSE SELECT 0;"

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property SectionKeys() As String()
        Get
            ' A new array is built on each call, so callers cannot change the shared list; its
            ' order is the order in which Save writes rows.
            Return New String() {ApplicationsSection, GroupShortcutsSection, ShortcutsSection, QuickCommandsSection}
        End Get
    End Property

    Public Shared Function IsKnownSection(ByVal sectionKey As String) As Boolean
        ' Nothing becomes an empty string, and surrounding spaces and letter case are ignored, so
        ' " Apps " counts as known.
        Return SectionKeys.Contains((If(sectionKey, String.Empty)).Trim(), StringComparer.OrdinalIgnoreCase)
    End Function

    Public Shared Function Load(ByVal connectionString As String, ByVal groupNo As Long) As Dictionary(Of String, Boolean)
        Using connection = New SqlConnection(connectionString)
            connection.Open()
            Using command = New SqlCommand(LoadSql, connection)
                command.Parameters.Add("@group", SqlDbType.BigInt).Value = groupNo
                Using reader = command.ExecuteReader()
                    Return If(reader.FieldCount = 0, Nothing, ReadStates(reader))
                End Using
            End Using
        End Using
    End Function

    Public Shared Sub Save(ByVal connection As SqlConnection, ByVal transaction As SqlTransaction, ByVal groupNo As Long, ByVal userNo As Long, ByVal states As IDictionary(Of String, Boolean))
        If states Is Nothing Then Return
        ' Every known section gets a row, not only those present in states. A section absent from
        ' states is saved as expanded, because TryGetValue leaves collapsed at False.
        For Each key In SectionKeys
            Dim collapsed As Boolean = False
            states.TryGetValue(key, collapsed)
            Using command = New SqlCommand(SaveSql, connection, transaction)
                AddSaveParameters(command, groupNo, userNo, key, collapsed)
                ' The returned flag is discarded, so when the table is missing Save writes nothing
                ' and raises no error.
                command.ExecuteScalar()
            End Using
        Next
    End Sub

    Private Shared Sub AddSaveParameters(ByVal command As SqlCommand, ByVal groupNo As Long, ByVal userNo As Long, ByVal sectionKey As String, ByVal collapsed As Boolean)
        command.Parameters.Add("@group", SqlDbType.BigInt).Value = groupNo
        command.Parameters.Add("@key", SqlDbType.NVarChar, 50).Value = sectionKey
        command.Parameters.Add("@collapsed", SqlDbType.Int).Value = If(collapsed, 1, 0)
        command.Parameters.Add("@user", SqlDbType.BigInt).Value = userNo
    End Sub

    Private Shared Function ReadStates(ByVal reader As SqlDataReader) As Dictionary(Of String, Boolean)
        Dim result As New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
        While reader.Read()
            AddState(result, reader)
        End While
        Return result
    End Function

    Private Shared Sub AddState(ByVal result As Dictionary(Of String, Boolean), ByVal reader As SqlDataReader)
        ' Row keys are trimmed and unknown ones skipped. Known keys are stored in lowercase, and a
        ' later row with the same key overwrites an earlier one. Any nonzero Collapsed value, for
        ' example 2, reads as True.
        Dim sectionKey = Convert.ToString(reader("SectionKey")).Trim()
        If Not IsKnownSection(sectionKey) Then Return
        result(sectionKey.ToLowerInvariant()) = Convert.ToInt32(reader("Collapsed")) <> 0
    End Sub

    Public Shared Async Function LoadForSessionAsync(ByVal session As VelratoWorkspaceShortcutSessionKey) As Task(Of Dictionary(Of String, Boolean))
        Dim result As Dictionary(Of String, Boolean) = Nothing
        ' Checked before connecting so no database work is done for a stale session.
        If session Is Nothing OrElse Not session.IsCurrent() Then Throw New InvalidOperationException("Home section session changed.")
        Using connection = New SqlConnection(session.ConnectionStringValue)
            Await connection.OpenAsync().ConfigureAwait(False)
            Using command = New SqlCommand(LoadSql, connection)
                command.Parameters.Add("@group", SqlDbType.BigInt).Value = session.GroupNo
                Using reader = Await command.ExecuteReaderAsync().ConfigureAwait(False)
                    If reader.FieldCount > 0 Then
                        result = New Dictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)
                        While Await reader.ReadAsync().ConfigureAwait(False)
                            AddState(result, reader)
                        End While
                    End If
                End Using
            End Using
        End Using
        ' Checked again after the awaits, because the session can change while the query runs; a
        ' stale result is rejected by throwing instead of being returned.
        If Not session.IsCurrent() Then Throw New InvalidOperationException("Home section session changed.")
        Return result
    End Function

    Public Shared Async Function SaveForSessionAsync(ByVal session As VelratoWorkspaceShortcutSessionKey, ByVal sectionKey As String, ByVal collapsed As Boolean) As Task(Of Boolean)
        If session Is Nothing OrElse Not session.IsCurrent() Then Throw New InvalidOperationException("Home section session changed.")
        If Not IsKnownSection(sectionKey) Then Return False
        Using connection = New SqlConnection(session.ConnectionStringValue)
            Await connection.OpenAsync().ConfigureAwait(False)
            Using command = New SqlCommand(SaveSql, connection)
                ' The key is trimmed and lowercased to match the stored keys, so " Quick " is
                ' saved as "quick".
                AddSaveParameters(command, session.GroupNo, session.UserNo, sectionKey.Trim().ToLowerInvariant(), collapsed)
                Dim scalar = Await command.ExecuteScalarAsync().ConfigureAwait(False)
                ' True only when the table existed and the upsert ran; a missing table yields 0,
                ' and so False.
                Return scalar IsNot Nothing AndAlso scalar IsNot DBNull.Value AndAlso Convert.ToInt32(scalar) = 1
            End Using
        End Using
    End Function
End Class
