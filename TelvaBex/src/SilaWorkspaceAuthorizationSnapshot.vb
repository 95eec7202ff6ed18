' Holds the captured authorization state for one workspace module and answers command and sheet
' checks against it. Administrator status is decided by a user number of zero. Command checks look
' in the stored name sets first and fall back to an optional evaluator delegate. Refresh hands the
' snapshot to the authorization service and returns its result.
Imports System
Imports System.Collections.Generic

Public NotInheritable Class SilaWorkspaceEffectiveAccessPolicy

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Only user number zero counts as administrator, so any other value, including a negative one,
    ''' gives False.
    ''' </summary>
    Public Shared Function IsAdministrator(ByVal userNo As Long) As Boolean
        Return userNo = 0L
    End Function

End Class

Public NotInheritable Class SilaWorkspaceAuthorizationSnapshot

    Friend Property PermissionEvaluator As Func(Of String, Boolean)
    Friend Property SourceModule As VelratoWorkspaceModuleDefinition
    Public Property CapturedAt As Date = Date.Now
    Public Property ModuleKey As String = String.Empty
    Public Property ModuleAllowed As Boolean
    Public Property IsAdministrator As Boolean
    Public Property CanViewDashboard As Boolean
    Public Property CanViewMovement As Boolean
    Public Property CanViewAmounts As Boolean
    Public Property DenialReason As String = String.Empty
    Public Property Scope As New SilaWorkspaceDataScope()
    Public Property Profile As New SilaWorkspaceDashboardPermissionProfile()
    Public Property AllowedCommandNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Public Property EnabledCommandNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' A blank or null name, or a disallowed module, gives False. A name found in
    ''' AllowedCommandNames is settled by the sets alone: with requireEnabled it must also be in
    ''' EnabledCommandNames. Otherwise the evaluator decides, and any exception it throws counts as
    ''' a denial.
    ''' </summary>
    Public Function IsCommandAllowed(commandName As String, Optional requireEnabled As Boolean = True) As Boolean
        Dim normalizedCommand = If(commandName, String.Empty).Trim()
        If normalizedCommand.Length = 0 OrElse Not Me.ModuleAllowed Then Return False

        Dim allowed = Me.AllowedCommandNames.Contains(normalizedCommand)
        If Not allowed AndAlso Me.PermissionEvaluator IsNot Nothing Then
            Try
                allowed = Me.PermissionEvaluator(normalizedCommand)
            Catch
                allowed = False
            End Try
        End If
        If Not allowed Then Return False
        If Not requireEnabled Then Return True

        If Me.AllowedCommandNames.Contains(normalizedCommand) Then
            Return Me.EnabledCommandNames.Contains(normalizedCommand)
        End If

        ' This line is reached only after the evaluator granted the name, so here it always
        ' returns True and an evaluator grant counts as enabled.
        Return Me.PermissionEvaluator IsNot Nothing
    End Function

    ''' <summary>
    ''' Gives False when the module is disallowed or Scope is Nothing; otherwise the scope decides.
    ''' </summary>
    Public Function IsSheetAllowed(sheetID As Long) As Boolean
        Return Me.ModuleAllowed AndAlso Me.Scope IsNot Nothing AndAlso Me.Scope.IsSheetAllowed(sheetID)
    End Function

    Public Function Refresh() As SilaWorkspaceAuthorizationSnapshot
        Return VelratoWorkspaceAuthorizationService.Refresh(Me)
    End Function

End Class
