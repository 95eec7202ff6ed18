''' <summary>
''' Opens the audio recording window for one archive record, or brings back the one already open. It
''' first checks the record and runs an authorization check in its own committed transaction before
''' any window appears. It then builds a store and a draft bound to that record, to the user, and to
''' an optional medical service. The form gets two callbacks: the precheck, and a save function. The
''' save function re-checks that the session has not changed, re-runs the precheck, makes sure the
''' schema exists, and then hands off to SilaArchiveAudioStore.SaveRecording.
''' </summary>
Public NotInheritable Class SilaArchiveAudioLauncher
    Public Shared Function Open(source As VelratoArchiveCenterStore,
                                reference As VelratoArchiveFileRef, group As String, caption As String,
                                owner As Form, Optional service As MedicalServiceContext = Nothing) As FrmArchiveAudio
        ' Only one recording window exists at a time. An open one is restored and returned as it
        ' is, so the arguments of this call are ignored in that case, including a different
        ' reference.
        Dim current = FrmArchiveAudio.Current
        If current IsNot Nothing Then
            current.WindowState = FormWindowState.Normal
            current.Activate()
            Return current
        End If
        ' This check comes after the reuse check, so a bad reference only throws when a new window
        ' would be created.
        If reference Is Nothing OrElse reference.DocumentID <= 0 Then Throw New InvalidOperationException("اختر مجلدًا عامًا أو سجلًا محفوظًا أولًا.")
        ' A new reference object built from the caller's fields, so later changes to the caller's
        ' object do not move the store, the draft or the authorization target.
        Dim coreReference = New VelratoArchiveFileRef With {.Storage = reference.Storage, .DocumentID = reference.DocumentID, .DocumentType = reference.DocumentType, .FileID = reference.FileID, .SourceKey = reference.SourceKey, .ServiceID = reference.ServiceID}
        ' A service context is only loaded when the caller gave none and the reference carries a
        ' non-empty ServiceID.
        If service Is Nothing AndAlso reference.ServiceID <> Guid.Empty Then service = MedicalServiceExecutionService.LoadContext(source.ConnectionString, reference.ServiceID, source.UserID)
        Dim currentService = service, session = VelratoSessionContext.Current
        ' The session captured here is compared by reference on every call, so switching the user
        ' or company session makes every later authorization throw. Service recordings are
        ' authorized through the service path, and others through the archive source.
        Dim authorize As Action(Of SqlClient.SqlConnection, SqlClient.SqlTransaction, String) =
            Sub(c, tx, action)
                If Not Object.ReferenceEquals(session, VelratoSessionContext.Current) Then Throw New UnauthorizedAccessException("تغيرت جلسة المستخدم أو الشركة.")
                If currentService IsNot Nothing Then
                    MedicalServiceExecutionService.AuthorizeAudioRecording(c, tx, currentService, source.UserID)
                Else
                    source.AuthorizeRecording(c, tx, coreReference)
                End If
            End Sub
        ' Each call opens its own connection and transaction and commits it once authorization
        ' passes.
        Dim precheck As Action =
            Sub()
                Using c = source.OpenConnection(), tx = c.BeginTransaction()
                    authorize(c, tx, "Add")
                    tx.Commit()
                End Using
            End Sub
        ' Runs before the form is built, so an unauthorized user gets an exception and no window.
        precheck()
        Dim store As New SilaArchiveStore(source.ConnectionString, coreReference.DocumentID, coreReference.DocumentType, source.UserID, CInt(coreReference.Storage), authorize)
        Dim definition = SilaArchiveSourceRegistry.Definitions().FirstOrDefault(Function(d) d.Key = coreReference.SourceKey AndAlso d.Ambiguous)
        If definition IsNot Nothing Then store.SourceKey = definition.Key
        ' ByteLimit is 100 MiB (104857600) without a service and 20 MiB (20971520) with one.
        ' ServiceID is Guid.Empty when there is no service, which SaveRecording uses to choose the
        ' path.
        Dim draft = New VelratoAudioDraft With {.CompanyKey = VelratoAudioDraft.CompanyIdentity(source.ConnectionString), .UserID = source.UserID, .Storage = CInt(coreReference.Storage), .DocumentID = coreReference.DocumentID, .DocumentType = coreReference.DocumentType, .ServiceID = If(currentService Is Nothing, Guid.Empty, currentService.MedicalServiceID), .GroupName = VelratoArchiveGroups.Normalize(group), .ByteLimit = If(currentService Is Nothing, 104857600L, 20971520L)}
        Dim form = New FrmArchiveAudio
        form.Configure(draft, caption & " / " & If(draft.GroupName = "", "بدون مجموعة", draft.GroupName), precheck, Function(recording) As Long
                                                                                                                       ' The guard is attached to each recording so the
                                                                                                                       ' store can check the session again at its own
                                                                                                                       ' points, as well as here.
                                                                                                                       recording.SessionGuard = Sub() If Not Object.ReferenceEquals(session, VelratoSessionContext.Current) Then Throw New UnauthorizedAccessException("تغيرت جلسة التسجيل.")
                                                                                                                       precheck()
                                                                                                                       source.EnsureSchema()
                                                                                                                       SilaArchiveAudioStore.Ensure(source.ConnectionString)
                                                                                                                       Return SilaArchiveAudioStore.SaveRecording(store, recording, currentService)
                                                                                                                   End Function)
        ' With no owner given, the first open FrmMain becomes the owner. With neither, the form is
        ' shown without an owner.
        Dim main As Form = If(owner, Application.OpenForms.OfType(Of FrmMain).FirstOrDefault)
        If main Is Nothing Then form.Show() Else form.Show(main)
        Return form
    End Function
End Class
