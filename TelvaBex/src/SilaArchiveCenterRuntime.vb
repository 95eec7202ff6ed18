' Decides whether the current user may reach the electronic archive, builds an archive store tied
' to the current connection, user and session, and reopens the screen that owns an archived file's
' source document. CreateStore captures the session object, user number and display source once.
' It gives the store a permission predicate and a check delegate that throws once any of those
' captured values change or form access is lost. CanOpen and OpenOriginal both work through such a
' store. CanOpen turns every exception into False, while OpenOriginal lets failures reach its
' caller.
Imports System.Data.SqlClient

Public NotInheritable Class SilaArchiveCenterRuntime
    Private Sub New()
    End Sub

    Public Shared Function NavigationAvailable() As Boolean
        ' This uses the same form-access key and argument that CreateStore's check delegate
        ' repeats.
        Return GlobalVariables.FormAccess("الأرشيف الالكتروني", False)
    End Function

    Public Shared Function CreateStore() As VelratoArchiveCenterStore
        ' The display form of the connection string is kept and later compared ordinally, so any
        ' change in that text counts as a different source.
        Dim source = VelratoDocumentClassificationRuntime.DisplaySource(MedicalClinicalSql.ConnectionString())
        Dim user = MedicalClinicalSql.UserNo()
        Dim session = VelratoSessionContext.Current
        ' A permission counts only when the module grants it and the license allows it; both calls
        ' must succeed.
        Return New VelratoArchiveCenterStore(
            source,
            user,
            Function(name) VelratoModuleAccessService.PermissionAvailable(name) AndAlso VelratoModuleAccessService.PermissionLicenseAllowed(name, False),
            Sub()
                ' The session, user and source were captured when the store was created, so this
                ' reference comparison fails once VelratoSessionContext.Current has been replaced,
                ' even if the new session has the same user.
                If session IsNot VelratoSessionContext.Current Then Throw New UnauthorizedAccessException("انتهت جلسة الأرشيف؛ افتحه من جديد.")
                ' The user number is compared by value and the source text exactly, so even a
                ' case-only difference in the source text is treated as a change.
                If MedicalClinicalSql.UserNo() <> user OrElse
                   Not String.Equals(source, VelratoDocumentClassificationRuntime.DisplaySource(MedicalClinicalSql.ConnectionString()), StringComparison.Ordinal) Then
                    Throw New UnauthorizedAccessException("تغير المستخدم أو الشركة؛ افتح الأرشيف من جديد.")
                End If
                ' Form access is read again on each check, so losing it after the store was
                ' created fails later calls.
                If Not GlobalVariables.FormAccess("الأرشيف الالكتروني", False) Then
                    Throw New UnauthorizedAccessException("ترخيص الأرشيف غير متاح.")
                End If
            End Sub)
    End Function

    Public Shared Function CanOpen() As Boolean
        Try
            ' Failures in store creation, the connection or any query fall into the Catch block
            ' and yield False, so the archive is hidden rather than reporting an error.
            Dim store = CreateStore()
            Using connection = store.OpenConnection()
                Dim principal = store.Principal(connection, Nothing)
                ' General archive management grants access before any per-source checks.
                If principal.Permission("ChArchiveGeneralManage") Then Return True
                For Each source In SilaArchiveSourceRegistry.Definitions()
                    ' A source is skipped without its permission, or when it is financial and the
                    ' principal lacks the ShowSarPay flag.
                    If Not principal.Permission(source.Permission) OrElse (source.Financial AndAlso Not principal.Flag("ShowSarPay")) Then Continue For
                    ' A source that does not use sheets, or a principal with UserID 0, grants
                    ' access with no sheet lookup.
                    If Not source.UsesSheets OrElse principal.UserID = 0 Then Return True
                    ' Counts sheets of the source's base type that are assigned to the principal's
                    ' group; one is enough.
                    Using command = VelratoArchiveSql.ArchiveCommand(connection, Nothing,
                                                                  "SELECT COUNT(*) FROM dbo.TblGroupAndSheet gs JOIN dbo.TblSheet s ON s.SheetID=gs.SheetID WHERE gs.GroupNo=@group AND s.DocumentType=@type",
                                                                  "@group", principal.GroupID, "@type", source.BaseType)
                        If Convert.ToInt32(command.ExecuteScalar()) > 0 Then Return True
                    End Using
                Next
                ' These three hospital permissions are checked only after no source qualified.
                If principal.Permission("BarHospitalKhedma") OrElse principal.Permission("BarHospitalDoctorCard") OrElse principal.Permission("BarHospitalLabResult") Then Return True
                ' OBJECT_ID returns NULL when the ACL table is absent, so there can be no general
                ' folders to grant access.
                Using command = New SqlCommand("SELECT OBJECT_ID('dbo.TblGeneralArchiveAcl','U')", connection)
                    If Convert.IsDBNull(command.ExecuteScalar()) Then Return False
                End Using
                ' Access is granted only if at least one general folder carries the View right for
                ' this principal.
                Return SilaArchiveGeneralAccess.AllowedFolders(connection, Nothing, principal, SilaArchiveFolderRights.View).Rows.Count > 0
            End Using
        Catch
            Return False
        End Try
    End Function

    Public Shared Sub OpenOriginal(store As VelratoArchiveCenterStore, reference As VelratoArchiveFileRef, owner As Form)
        ' The file is read with the View right. General-storage files have no source document, so
        ' they are refused here.
        Dim file = store.ReadFile(reference, SilaArchiveFolderRights.View)
        If file.Storage = SilaArchiveStorageKind.General Then Throw New InvalidOperationException("الملف العام مستقل عن المستندات.")

        ' Single throws unless exactly one registry definition has this key.
        If file.SourceKey.StartsWith("invoice.", StringComparison.Ordinal) Then
            Dim source = SilaArchiveSourceRegistry.Definitions().Single(Function(d) d.Key = file.SourceKey)
            Dim main = Application.OpenForms.OfType(Of FrmMain)().FirstOrDefault()
            If main Is Nothing Then Throw New InvalidOperationException("افتح الشاشة الرئيسية أولًا.")
            ' DocumentType goes through CInt, which throws if the value does not fit in an
            ' Integer.
            main.OpenWorkspaceFatoraDocument(owner, source.BaseType, file.SheetName, file.DocumentID, CInt(file.DocumentType), True)
        ElseIf file.SourceKey = "medical.invoice" OrElse file.SourceKey = "medical.service" Then
            Dim form As Form = New FrmSickFatora With {.FatNo = file.DocumentID}
            form.Show(owner)
        ElseIf file.SourceKey = "receipt.19" OrElse file.SourceKey = "receipt.20" Then
            Dim form As Form = New FrmCurrencyEsal With {.DocumentType_Sheet = file.DocumentType, .SelectedEsalID = file.DocumentID}
            form.Show(owner)
        ElseIf file.SourceKey = "receipt.21" Then
            Dim form As Form = New FrmEsalHajez With {.DocumentType_Sheet = file.DocumentType, .SelectedEsalID = file.DocumentID, .FormType_Number = 21}
            form.Show(owner)
        ElseIf file.SourceKey.StartsWith("receipt.", StringComparison.Ordinal) Then
            Dim form As Form = New FrmEsal With {.DocumentType_Sheet = file.DocumentType, .SelectedEsalID = file.DocumentID}
            form.Show(owner)
        ElseIf file.SourceKey = "journal" Then
            Dim journalID As Long
            Using connection = store.OpenConnection()
                ' For journals the file's DocumentID is a QaidID; it is mapped to the journal's
                ' own DocumentID before the form opens.
                Using command = VelratoArchiveSql.ArchiveCommand(connection, Nothing, "SELECT DocumentID FROM dbo.TblQaidNo WHERE QaidID=@id AND DocumentType=@kind",
                                                              "@id", file.DocumentID, "@kind", file.DocumentType)
                    journalID = Convert.ToInt64(command.ExecuteScalar())
                End Using
            End Using
            Dim form As Form = New FrmQaidMaly With {.DocumentType_Sheet = file.DocumentType, .SelectedQaidMalyID = journalID}
            form.Show(owner)
        ElseIf file.SourceKey = "item" Then
            Dim form As Form = New FrmItem With {.SelectedItemID = file.DocumentID}
            form.Show(owner)
        ElseIf file.SourceKey = "account" Then
            Dim form = SilaAccountScreens.CreateChart()
            VelratoFormPlacement.CenterOnOwner(form, owner, False)
            form.Show(owner)
            ' OpenArchiveRecord runs only if the form did not close itself during Show.
            If Not form.IsDisposed Then form.OpenArchiveRecord(file.DocumentID)
        ElseIf file.SourceKey = "workorder" Then
            ' These forms are shown first and then told which record to load. Party and patient
            ' forms below load before Show.
            Dim form As New FrmGarmetraAmal
            form.Show(owner)
            form.OpenArchiveRecord(file.DocumentID)
        ElseIf file.SourceKey = "currency" Then
            Dim form As New FrmCurrencySarf
            form.Show(owner)
            form.OpenArchiveRecord(file.DocumentID)
        ElseIf file.SourceKey = "room" Then
            Dim form As New FrmRoom
            form.Show(owner)
            form.OpenArchiveRecord(file.DocumentID)
        ElseIf file.SourceKey = "cost" Then
            Dim form As New FrmTreeCost
            form.Show(owner)
            form.OpenArchiveRecord(file.DocumentID)
        ElseIf file.SourceKey = "driver" Then
            Dim form As New FrmWelvezoDriver
            form.Show(owner)
            form.OpenArchiveRecord(file.DocumentID)
        ElseIf file.SourceKey = "project" Then
            Dim form As New FrmProject
            form.Show(owner)
            form.OpenArchiveRecord(file.DocumentID)
        ElseIf file.SourceKey = "party" Then
            Dim form As New FrmParty
            form.OpenForParty(file.DocumentID)
            form.Show(owner)
        ElseIf file.SourceKey = "patient" Then
            Dim form As New FrmSick
            form.PrepareWorkspacePatient(file.DocumentID)
            form.Show(owner)
        Else
            ' Any key not matched above has no document-opening path, so the caller gets an
            ' exception instead.
            Throw New InvalidOperationException("استخدم «أرشيف السجل» لهذا المصدر؛ لا يوجد مسار فتح مستند معتمد له بعد.")
        End If
    End Sub
End Class
