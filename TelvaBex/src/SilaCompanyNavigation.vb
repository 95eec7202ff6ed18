''' <summary>
''' Closes the application's open business windows, either when the company becomes unavailable or
''' before a switch. The main form, the selector, the main form's own workspace home page, and wait
''' and splash forms are always left open. CloseForCompanyLoss closes everything else and returns
''' user-facing Arabic messages. For the two document window types, a note is also recorded through
''' SilaOutageDocuments. CloseBusinessForms instead stops at the first window that refuses to close
''' and reports failure.
''' </summary>
Public NotInheritable Class SilaCompanyNavigation

    Private Sub New()
    End Sub

    Private Shared Function IsOwnedWorkspaceHome(window As Form, main As Form) As Boolean
        ' False when main is Nothing, so no window counts as its home page then.
        Return main IsNot Nothing AndAlso TypeOf window Is FrmWorkspaceHomePage AndAlso window.MdiParent Is main
    End Function

    Friend Shared Function CloseForCompanyLoss(main As Form, selector As Form, company As String, source As String) As List(Of String)
        Dim warnings As New List(Of String)
        Dim closed As New List(Of String)
        ' Iterates a snapshot, because closing windows changes OpenForms during the loop.
        For Each window As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If window Is main OrElse window Is selector OrElse IsOwnedWorkspaceHome(window, main) OrElse
               window.IsDisposed OrElse TypeOf window Is DevExpress.XtraWaitForm.WaitForm OrElse
               TypeOf window Is DevExpress.XtraSplashScreen.SplashScreen Then Continue For
            Dim invoice = TryCast(window, FrmFatora)
            Dim title = window.Text
            ' Invoice windows supply their own message and are then closed like the rest.
            If invoice IsNot Nothing Then
                warnings.Add(invoice.PrepareForOutageClose(company, source))
            ElseIf window.Visible AndAlso Not String.IsNullOrWhiteSpace(title) Then
                Dim journal = TryCast(window, FrmQaidMaly)
                Dim rent = TryCast(window, FrmEsal)
                Dim documentNo = String.Empty
                ' Uses the document number, falling back to the ID field. A resulting "0" is not
                ' appended to the title.
                If journal IsNot Nothing Then documentNo = If(journal.DocumentNo.Text.Trim().Length > 0, journal.DocumentNo.Text.Trim(), journal.QaidID.Text.Trim())
                If rent IsNot Nothing Then documentNo = If(rent.DocumentNo.Text.Trim().Length > 0, rent.DocumentNo.Text.Trim(), rent.EsalID.Text.Trim())
                If documentNo.Length > 0 AndAlso documentNo <> "0" Then title &= " رقم " & documentNo
                Dim sourceTitle = title
                Dim note = If(journal IsNot Nothing, title & ". بقيت البنود المحفوظة في الشركة.", title)
                If journal IsNot Nothing OrElse rent IsNot Nothing Then
                    Try
                        SilaOutageDocuments.Remember(company, source, New SilaOutageDocument With {.Note = note, .CutUtcTicks = DateTime.UtcNow.Ticks})
                    Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                        Diagnostics.Trace.TraceWarning("SILA_OUTAGE_NOTE_FAILED " & ex.GetType().Name)
                    End Try
                End If
                ' The two document types get their own warning, and other titled windows are
                ' listed together at the end.
                If journal IsNot Nothing OrElse rent IsNot Nothing Then
                    warnings.Add(sourceTitle & " كان مفتوحًا عند الانقطاع" & If(journal IsNot Nothing, "، وبقيت البنود المحفوظة في الشركة.", "."))
                Else : closed.Add(title) : End If
                If journal IsNot Nothing Then journal.Hide()
            End If
            Try
                window.Close()
            Catch ex As Exception When Not TypeOf ex Is OutOfMemoryException
                Diagnostics.Trace.TraceWarning("SILA_BRANCH_CLOSE " & window.GetType().Name & " " & ex.GetType().Name)
            End Try
            ' A window still undisposed after Close is disposed forcibly, and the user is told.
            If Not window.IsDisposed Then
                window.Dispose()
                warnings.Add("أُغلقت شاشة " & title & " عند الانقطاع.")
            End If
        Next
        If closed.Count > 0 Then warnings.Add("أُغلقت هذه الشاشات عند الانتقال إلى الفرع، وافتحها من جديد إن احتجتها: " & String.Join("، ", closed) & ".")
        Return warnings
    End Function

    Public Shared Function CloseBusinessForms(main As Form, selector As Form) As Boolean
        Return CloseBusinessForms(main, selector, Nothing)
    End Function

    Public Shared Function CloseBusinessForms(main As Form, selector As Form, keep As Form) As Boolean
        ' Windows closed before a refusal stay closed, because the method returns on the first
        ' refusal.
        For Each window In Application.OpenForms.Cast(Of Form)().ToList()
            If window Is main OrElse window Is selector OrElse window Is keep OrElse IsOwnedWorkspaceHome(window, main) OrElse
               window.IsDisposed OrElse TypeOf window Is DevExpress.XtraWaitForm.WaitForm OrElse
               TypeOf window Is DevExpress.XtraSplashScreen.SplashScreen Then Continue For
            window.Close()
            ' A window counts as refusing only if it is both undisposed and still open, for
            ' example when its closing handler cancelled.
            If Not window.IsDisposed AndAlso Application.OpenForms.Cast(Of Form)().Contains(window) Then
                Diagnostics.Trace.TraceWarning("SILA_CLOSE_BUSINESS_FORMS_REFUSED " & window.GetType().Name & " visible=" & window.Visible.ToString())
                Return False
            End If
        Next
        Return True
    End Function
End Class
