Friend NotInheritable Class VelratoGuideTourAccess
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns an empty string when the step is allowed, otherwise a status name. Any exception
    ''' during the checks becomes "AuthorizationError".
    ''' </summary>
    Friend Shared Function Check([step] As SilaGuideTourStep, context As VelratoGuideTourContext, defaultBar As String) As String
        Try
            For Each permission In [step].Permissions
                If Not VelratoGuideTourPermissionNames.IsKnownLegacyField(permission) Then
                    Return "PermissionUnknown"
                End If
            Next

            Dim targetBar = If([step].OpenBar <> String.Empty, [step].OpenBar, defaultBar)
            Dim openBarIsLegacy = targetBar <> String.Empty AndAlso VelratoGuideTourPermissionNames.IsKnownLegacyField(targetBar)
            Dim openBarIsSystemEntry = targetBar <> String.Empty AndAlso VelratoGuideTourPermissionNames.IsKnownSystemEntry(targetBar)
            Dim openBarIsDerivedEntry = targetBar <> String.Empty AndAlso SilaGuideRuntime.IsDerivedEntry(targetBar)
            If targetBar <> String.Empty AndAlso Not openBarIsLegacy AndAlso Not openBarIsSystemEntry AndAlso Not openBarIsDerivedEntry Then
                Return "AuthorizationError"
            End If

            Dim audience = SilaGuideRuntime.CurrentAudience(False)
            ' The "Unknown" checks run before the matching "Skipped" checks, so a missing audience
            ' value gives an unknown status rather than a skip. A negative SystemType counts as
            ' unknown.
            If [step].SystemTypes.Length > 0 AndAlso audience.SystemType < 0 Then Return "ActivityUnknown"
            If [step].Products.Length > 0 AndAlso String.IsNullOrWhiteSpace(audience.Product) Then Return "ProductUnknown"
            If [step].SystemTypes.Length > 0 AndAlso Not [step].SystemTypes.Contains(audience.SystemType) Then Return "SkippedActivity"
            If [step].Products.Length > 0 AndAlso Not [step].Products.Contains(audience.Product, StringComparer.OrdinalIgnoreCase) Then Return "SkippedProduct"
            If [step].Scope <> String.Empty AndAlso Not VelratoModuleAccessService.ScopeAvailable([step].Scope) Then Return "SkippedLicense"
            If targetBar <> String.Empty Then
                If openBarIsLegacy AndAlso Not SilaPermissionEvaluator.CanExecuteLegacyField(targetBar, False) Then Return "SkippedPermission"
                If openBarIsDerivedEntry AndAlso Not SilaGuideRuntime.CanUseDerivedEntry(targetBar) Then Return "SkippedPermission"

                Dim bar = NativeEntryMain(context)
                ' System and derived entries need a single main form and wait until one is found.
                ' A legacy field with no main form is not blocked here.
                If openBarIsSystemEntry OrElse openBarIsDerivedEntry Then
                    If bar Is Nothing Then Return "WaitingForContext"
                End If
                If bar IsNot Nothing AndAlso Not bar.CanOpenGuideBar(targetBar) Then
                    Return "SkippedPermission"
                End If
            End If

            For Each permission In [step].Permissions
                Dim decision = SilaPermissionEvaluator.EvaluateLegacyPermission(permission, False)
                ' Display is always required. Execute is also required unless Expect is "none".
                If Not decision.DisplayAllowed OrElse ([step].Expect <> "none" AndAlso Not decision.ExecuteAllowed) Then Return "SkippedPermission"
            Next

            If [step].SheetContextMember <> String.Empty Then
                If context Is Nothing Then Return "WaitingForContext"
                Dim value = SilaGuideTourTargets.Member(context.Root, [step].SheetContextMember, True)
                ' The editor is unwrapped to EditValue before the Control check, so an editor
                ' yields its value rather than its Text.
                Dim edit = TryCast(value, DevExpress.XtraEditors.BaseEdit)
                If edit IsNot Nothing Then value = edit.EditValue
                Dim valueControl = TryCast(value, Control)
                If valueControl IsNot Nothing Then value = valueControl.Text
                Dim sheetId As Long
                ' Null, non-numeric, zero or negative ids all mean no workbook is selected yet.
                If value Is Nothing OrElse Not Long.TryParse(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture), sheetId) OrElse sheetId <= 0 Then Return "WaitingForBook"
                If Not VelratoWorkspaceAuthorizationService.IsCurrentSheetAllowed(sheetId) Then Return "SkippedBookPermission"
            End If

            Dim stateMatches = VelratoGuideTourState.Matches([step].Conditions, If(context Is Nothing, Nothing, context.Root))
            ' Nothing from Matches means the state could not be read.
            If Not stateMatches.HasValue Then Return "ContextStateUnknown"
            If Not stateMatches.Value Then Return "SkippedContext"
            Return String.Empty
        Catch
            Return "AuthorizationError"
        End Try
    End Function

    ''' <summary>
    ''' Follows the Owner and MdiParent chains from the root's form. Returns a main form only when
    ''' exactly one is found; none or several give Nothing.
    ''' </summary>
    Private Shared Function NativeEntryMain(context As VelratoGuideTourContext) As FrmMain
        If context Is Nothing OrElse context.Root Is Nothing OrElse context.Root.IsDisposed Then Return Nothing

        Dim owner = context.Root.FindForm()
        If owner Is Nothing OrElse owner.IsDisposed Then Return Nothing
        If context.Window IsNot Nothing AndAlso Not Object.ReferenceEquals(context.Window, owner) Then Return Nothing

        Dim pending As New Queue(Of Form)()
        Dim visited As New List(Of Form)()
        Dim matches As New List(Of FrmMain)()
        pending.Enqueue(owner)

        While pending.Count > 0
            Dim window = pending.Dequeue()
            ' The visited list stops cycles in the owner chain.
            If window Is Nothing OrElse window.IsDisposed OrElse visited.Any(Function(item) Object.ReferenceEquals(item, window)) Then Continue While
            visited.Add(window)

            Dim bar = TryCast(window, FrmMain)
            If bar IsNot Nothing Then
                matches.Add(bar)
            End If

            If window.Owner IsNot Nothing Then pending.Enqueue(window.Owner)
            If window.MdiParent IsNot Nothing Then pending.Enqueue(window.MdiParent)
        End While

        Return If(matches.Count = 1, matches(0), Nothing)
    End Function

    Friend Shared Function IsSkip(status As String) As Boolean
        ' Ordinal and case-sensitive, so the empty allowed status is not a skip.
        Return status.StartsWith("Skipped", StringComparison.Ordinal)
    End Function
End Class
