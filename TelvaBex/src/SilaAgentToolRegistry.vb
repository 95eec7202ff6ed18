' Lazily builds one shared, de-duplicated list of agent tools from a fixed set of tool factories,
' then answers lookups by name and by session. All, Find and ForContext all read through the same
' cached list, so the first call to any of them triggers Build. IsAllowed decides per tool whether
' a session may use it, and ForContext keeps only the tools it passes, discarding the reason.
Imports System.Collections.Generic

''' <summary>
''' Single source of truth for Sila Agent tools. Add new tools by implementing
''' SilaAgentTool and registering them in Build below.
''' </summary>
Public NotInheritable Class SilaAgentToolRegistry
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Stays Nothing until the first All call, then holds the list that every later call returns;
    ''' it is never rebuilt.
    ''' </summary>
    Private Shared _all As List(Of SilaAgentTool)
    Private Shared ReadOnly _syncRoot As New Object

    Public Shared Function All() As IList(Of SilaAgentTool)
        ' The Nothing check sits inside the lock, so concurrent first callers cannot both run
        ' Build.
        SyncLock _syncRoot
            If _all Is Nothing Then _all = Build()
            Return _all
        End SyncLock
    End Function

    Public Shared Function Find(name As String) As SilaAgentTool
        ' A Nothing name becomes empty and is trimmed before a case-insensitive match, so " Foo "
        ' finds "foo"; no match returns Nothing.
        name = If(name, "").Trim()
        Return All().FirstOrDefault(Function(t) String.Equals(t.Name, name, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>Only tools this session may use.</summary>
    Public Shared Function ForContext(context As SilaAgentToolContext) As List(Of SilaAgentTool)
        Dim list As New List(Of SilaAgentTool)
        For Each tool In All()
            Dim reason As String = ""
            If IsAllowed(tool, context, reason) Then list.Add(tool)
        Next
        Return list
    End Function

    ''' <summary>
    ''' Checks run in a fixed order and the first failure sets reason and returns False; e.g. an
    ''' Admin tool asked for by group 2 yields "admin_only" even if its permissions would also fail.
    ''' </summary>
    Public Shared Function IsAllowed(tool As SilaAgentTool, context As SilaAgentToolContext,
                                     ByRef reason As String) As Boolean
        reason = ""
        If tool Is Nothing Then reason = "unknown_tool" : Return False
        If context Is Nothing OrElse context.Session Is Nothing OrElse context.Session.UserNo <= 0 Then
            reason = "no_session"
            Return False
        End If
        If tool.Kind = SilaAgentToolKind.Admin AndAlso context.Session.GroupNo <> 1 Then
            reason = "admin_only"
            Return False
        End If
        If Not String.IsNullOrWhiteSpace(tool.PermissionGroup) _
           AndAlso Not SilaPermissionService.IsFeatureAllowedForSession(context.Session, tool.PermissionGroup) Then
            reason = "permission_group:" & tool.PermissionGroup
            Return False
        End If
        ' Holding any one listed permission is enough; a Nothing or empty array skips this check.
        If tool.AnyPermission IsNot Nothing AndAlso tool.AnyPermission.Length > 0 Then
            Dim hasAny = False
            For Each perm In tool.AnyPermission
                If SilaPermissionService.HasPermission(context.Session, perm) Then hasAny = True : Exit For
            Next
            If Not hasAny Then
                reason = "permission:" & String.Join("/", tool.AnyPermission)
                Return False
            End If
        End If
        ' Feature toggle
        If tool.IsAvailable IsNot Nothing Then
            Dim avail = False
            ' An exception thrown by the toggle delegate counts as unavailable instead of
            ' propagating to the caller.
            Try
                avail = tool.IsAvailable.Invoke(context)
            Catch
                avail = False
            End Try
            If Not avail Then
                reason = "feature_off"
                Return False
            End If
        End If
        Return True
    End Function

    Private Shared Function Build() As List(Of SilaAgentTool)
        Dim collected As New List(Of SilaAgentTool)
        collected.AddRange(SilaAgentCoreTools.Create())
        collected.AddRange(SilaAgentReportTools.Create())
        collected.AddRange(SilaAgentAccountingTools.Create())
        collected.AddRange(VelratoAgentDimensionTools.Create())
        collected.AddRange(SilaAgentOperationsTools.Create())
        collected.AddRange(SilaAgentHospitalTools.Create())
        collected.AddRange(SilaAgentActivityTools.Create())
        collected.AddRange(SilaAgentCardsTools.Create())
        collected.AddRange(SilaAgentBusinessTools.Create())
        collected.AddRange(SilaAgentKnowledgeTools.Create())
        collected.AddRange(SilaAgentReadonlySqlTool.Create())
        ' The first tool with a given name wins, compared case-insensitively, so factory order
        ' sets precedence; later duplicates and Nothing or nameless entries are dropped silently.
        Dim dup As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim final As New List(Of SilaAgentTool)
        For Each t In collected
            If t Is Nothing OrElse String.IsNullOrWhiteSpace(t.Name) Then Continue For
            If dup.Add(t.Name) Then final.Add(t)
        Next
        Return final
    End Function
End Class
