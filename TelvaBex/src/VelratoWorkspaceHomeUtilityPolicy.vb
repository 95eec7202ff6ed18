' Builds the home utility list and decides whether each entry is enabled. CreateSnapshot walks a
' fixed caption table, turns each index into a utility kind, drops excluded kinds and asks
' IsAllowed about the rest. IsAllowed checks IsPublicUtility before falling back to the caller's
' permission delegate. IsAuthenticated supplies the flag that both of those methods take.
Imports DevExpress.Utils.Svg

''' <summary>
''' Owns the authoritative Workspace utility catalog and authorization policy.
''' </summary>
Public NotInheritable Class VelratoWorkspaceHomeUtilityPolicy

    Private Sub New()
    End Sub

    Public Shared Function IsPublicUtility(ByVal kind As VelratoWorkspaceHomeUtilityKind) As Boolean
        Select Case kind
            Case VelratoWorkspaceHomeUtilityKind.Logout,
                 VelratoWorkspaceHomeUtilityKind.Appearance,
                 VelratoWorkspaceHomeUtilityKind.Help,
                 VelratoWorkspaceHomeUtilityKind.License,
                 VelratoWorkspaceHomeUtilityKind.Backup,
                 VelratoWorkspaceHomeUtilityKind.Updates,
                 VelratoWorkspaceHomeUtilityKind.Guide
                Return True
        End Select

        Return False
    End Function

    Public Shared Function IsAuthenticated(ByVal sessionReady As Boolean,
                                           ByVal userNumber As Long) As Boolean
        ' A user number of zero counts as authenticated. Only a negative number, or a session that
        ' is not ready, fails.
        Return sessionReady AndAlso Not userNumber < 0L
    End Function

    Public Shared Function IsAllowed(ByVal kind As VelratoWorkspaceHomeUtilityKind,
                                     ByVal authenticated As Boolean,
                                     ByVal permitted As Func(Of VelratoWorkspaceHomeUtilityKind, Boolean)) As Boolean
        ' Authentication gates every kind, public ones included, so an unauthenticated caller gets
        ' False even for Logout.
        If Not authenticated Then Return False
        If IsPublicUtility(kind) Then Return True

        ' For a non-public kind with no delegate the result is False, so a delegate is required to
        ' enable any restricted utility.
        Return permitted IsNot Nothing AndAlso permitted(kind)
    End Function

    Public Shared Function CreateSnapshot(ByVal authenticated As Boolean,
                                          ByVal permitted As Func(Of VelratoWorkspaceHomeUtilityKind, Boolean),
                                          Optional ByVal sourceSvg As Func(Of VelratoWorkspaceHomeUtilityKind, SvgImage) = Nothing,
                                          Optional ByVal sourceRaster As Func(Of VelratoWorkspaceHomeUtilityKind, Image) = Nothing) As List(Of VelratoWorkspaceHomeUtilityDefinition)
        ' Captions are matched to kinds by position: element i is used for the kind whose numeric
        ' value is i. Reordering either this array or the enum values mismatches captions and
        ' kinds.
        Dim captions() As String = {"تسجيل الخروج", "المظهر", "الإعدادات", "المساعدة", "الترخيص", "النسخ الاحتياطي", "واتساب", "التحديثات", "دليل المستخدم"}

        Dim utilities As New List(Of VelratoWorkspaceHomeUtilityDefinition)
        For index As Integer = 0 To captions.Length - 1
            Dim kind As VelratoWorkspaceHomeUtilityKind = CType(index, VelratoWorkspaceHomeUtilityKind)

            Select Case kind
                ' Settings and License are never added to the snapshot, and the check below also
                ' drops Backup and WhatsApp. Their captions stay in the table so the later
                ' positions keep lining up.
                Case VelratoWorkspaceHomeUtilityKind.Settings, VelratoWorkspaceHomeUtilityKind.License
                    Continue For
            End Select

            If kind = VelratoWorkspaceHomeUtilityKind.Backup OrElse
               kind = VelratoWorkspaceHomeUtilityKind.WhatsApp Then
                Continue For
            End If

            utilities.Add(
                New VelratoWorkspaceHomeUtilityDefinition(
                    kind,
                    captions(index),
                    IsAllowed(kind, authenticated, permitted),
                    If(sourceSvg Is Nothing, Nothing, sourceSvg(kind)),
                    If(sourceRaster Is Nothing, Nothing, sourceRaster(kind))))
        Next

        Return utilities
    End Function

End Class
